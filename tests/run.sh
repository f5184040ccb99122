#!/usr/bin/env bash
# Builds the program and runs its tests: installs what is missing (Debian's mono-complete, xvfb
# and openssh-server), starts Xvfb and the stand-ins of stubs/ that the tests use, runs the tests,
# and stops what it started.   bash tests/run.sh
set -uo pipefail
root="$(cd "$(dirname "$0")/.." && pwd)"
cd "$root"

need=()
command -v mono >/dev/null || need+=(mono-complete)
command -v Xvfb >/dev/null || need+=(xvfb)
[ -x /usr/sbin/sshd ] || need+=(openssh-server)
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -q && DEBIAN_FRONTEND=noninteractive apt-get install -y -q "${need[@]}" || exit 1
fi

dotnet build tests/SelmeNix.Tests -v q -nologo || exit 1
dotnet build stubs/UpdateServer -v q -nologo || exit 1
dotnet build stubs/AiService -v q -nologo || exit 1

work="$(mktemp -d)"
pids=()
export SSH_DEVICE_DIR="$work/ssh-device"
cleanup() {
  for pid in "${pids[@]}"; do kill "$pid" 2>/dev/null; done
  stubs/ssh-device.sh stop
  rm -rf "$work"
}
trap cleanup EXIT

Xvfb -displayfd 3 -screen 0 1280x1024x24 3>"$work/display" 2>/dev/null &
pids+=($!)
head -c 300000 /dev/urandom > "$work/selmenix-setup.exe"
dotnet stubs/UpdateServer/bin/Debug/net10.0/UpdateServer.dll --port 8771 --version 99.0.0 --notes "Faster runs" --mandatory true --file "$work/selmenix-setup.exe" > "$work/update-server.log" &
pids+=($!)
dotnet stubs/AiService/bin/Debug/net10.0/AiService.dll --port 8772 --key test-key > "$work/ai-service.log" &
pids+=($!)
stubs/ssh-device.sh start || exit 1
for port in 8771 8772; do
  for _ in $(seq 100); do (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null && break; sleep 0.1; done
done
for _ in $(seq 100); do [ -s "$work/display" ] && break; sleep 0.1; done

# Mono takes the application-data folders from XDG_CONFIG_HOME and XDG_DATA_HOME.
DISPLAY=":$(cat "$work/display")" XDG_CONFIG_HOME="$work/config" XDG_DATA_HOME="$work/data" PATH="$root/stubs:$PATH" \
  dotnet test tests/SelmeNix.Tests --no-build -nologo 2>&1 | tee "$work/test.log"
status=${PIPESTATUS[0]}
summary=$(grep -E "(Passed|Failed)! +- Failed:" "$work/test.log" | tail -n 1)
passed=$(echo "$summary" | sed -n 's/.*Passed: *\([0-9]*\).*/\1/p')
failed=$(echo "$summary" | sed -n 's/.*Failed: *\([0-9]*\), Passed.*/\1/p')
echo "tests: ${passed:-0} passed, ${failed:-0} failed"
[ -n "$passed" ] && [ "$passed" -gt 0 ] || status=1
exit "$status"
