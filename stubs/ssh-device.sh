#!/usr/bin/env bash
# Device stand-in: a network device is an SSH server that runs commands. This starts Debian's
# OpenSSH server on 127.0.0.1 (port SSH_DEVICE_PORT, default 2222) with a host key made for it
# and a local user SSH_DEVICE_USER (default netadmin) with password SSH_DEVICE_PASSWORD (default
# netpass); commands are the shell's own (echo, hostname, ...). Needs root and openssh-server.
#   ssh-device.sh start | stop
set -eu
port="${SSH_DEVICE_PORT:-2222}"
user="${SSH_DEVICE_USER:-netadmin}"
password="${SSH_DEVICE_PASSWORD:-netpass}"
dir="${SSH_DEVICE_DIR:-/tmp/selmenix-ssh-device}"
case "${1:-}" in
  start)
    mkdir -p "$dir" /run/sshd
    [ -f "$dir/host_key" ] || ssh-keygen -q -t ed25519 -N '' -f "$dir/host_key"
    id "$user" >/dev/null 2>&1 || useradd -m -s /bin/sh "$user"
    echo "$user:$password" | chpasswd
    cat > "$dir/sshd_config" <<CONF
Port $port
ListenAddress 127.0.0.1
HostKey $dir/host_key
PidFile $dir/sshd.pid
PasswordAuthentication yes
KbdInteractiveAuthentication no
PermitRootLogin no
UsePAM no
AllowUsers $user
MaxStartups 100
CONF
    /usr/sbin/sshd -f "$dir/sshd_config" -E "$dir/sshd.log"
    for _ in $(seq 50); do (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null && exit 0; sleep 0.1; done
    echo "ssh-device: sshd did not start on 127.0.0.1:$port" >&2; exit 1 ;;
  stop)
    [ -f "$dir/sshd.pid" ] && kill "$(cat "$dir/sshd.pid")" 2>/dev/null || true
    rm -f "$dir/sshd.pid" ;;
  *) echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
