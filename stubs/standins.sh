# Starts the stand-ins of stubs/ for the script that sources this file (tests/run.sh, start.sh)
# and stops them when that script exits: Xvfb when DISPLAY is not set, the SSH device on
# 127.0.0.1:2222, the update server on 127.0.0.1:8771 (serving an installer made here) and the AI
# service on 127.0.0.1:8772.
#   start_standins UPDATE_VERSION UPDATE_NOTES UPDATE_MANDATORY AI_KEY
work="$(mktemp -d)"
pids=()
export SSH_DEVICE_DIR="$work/ssh-device"
stop_standins() {
  for pid in "${pids[@]}"; do kill "$pid" 2>/dev/null; done
  stubs/ssh-device.sh stop
  rm -rf "$work"
}
trap stop_standins EXIT

start_standins() {
  for project in stubs/UpdateServer stubs/AiService; do dotnet build "$project" -v q -nologo >/dev/null || return 1; done
  if [ -z "${DISPLAY:-}" ]; then
    Xvfb -displayfd 3 -screen 0 1280x1024x24 3>"$work/display" 2>/dev/null &
    pids+=($!)
    for _ in $(seq 100); do [ -s "$work/display" ] && break; sleep 0.1; done
    export DISPLAY=":$(cat "$work/display")"
  fi
  head -c 300000 /dev/urandom > "$work/selmenix-setup.exe"
  dotnet stubs/UpdateServer/bin/Debug/net10.0/UpdateServer.dll --port 8771 --version "$1" --notes "$2" \
    --mandatory "$3" --file "$work/selmenix-setup.exe" > "$work/update-server.log" &
  pids+=($!)
  dotnet stubs/AiService/bin/Debug/net10.0/AiService.dll --port 8772 --key "$4" > "$work/ai-service.log" &
  pids+=($!)
  stubs/ssh-device.sh start || return 1
  # Each says so once it listens; a connection made while .NET's HttpListener starts can crash it.
  for log in update-server.log ai-service.log; do
    for _ in $(seq 100); do grep -q "stand-in on" "$work/$log" 2>/dev/null && break; sleep 0.1; done
  done
}
