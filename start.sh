#!/usr/bin/env bash
# Starts the program under Mono with the stand-ins of stubs/ in reach: the SSH device on
# 127.0.0.1:2222, the update server on 127.0.0.1:8771 and the AI service on 127.0.0.1:8772, with
# the program's settings pointed at them and stubs/ first on PATH for Explorer and the opener.
# Without a DISPLAY it starts Xvfb. The stand-ins stop when the program ends.   ./start.sh
#   UPDATE_VERSION  the version the update feed offers (default 1.0.0, the program's own)
#   AI_KEY          the one API key the AI service stand-in takes (default demo-key)
set -u
root="$(cd "$(dirname "$0")" && pwd)"
cd "$root"
for project in src stubs/UpdateServer stubs/AiService; do dotnet build "$project" -v q -nologo >/dev/null || exit 1; done

work="$(mktemp -d)"
pids=()
export SSH_DEVICE_DIR="$work/ssh-device"
cleanup() {
  for pid in "${pids[@]}"; do kill "$pid" 2>/dev/null; done
  stubs/ssh-device.sh stop
  rm -rf "$work"
}
trap cleanup EXIT

if [ -z "${DISPLAY:-}" ]; then
  Xvfb -displayfd 3 -screen 0 1280x1024x24 3>"$work/display" 2>/dev/null &
  pids+=($!)
  for _ in $(seq 100); do [ -s "$work/display" ] && break; sleep 0.1; done
  export DISPLAY=":$(cat "$work/display")"
  echo "Xvfb started on display $DISPLAY"
fi
head -c 200000 /dev/urandom > "$work/selmenix-setup.exe"
dotnet stubs/UpdateServer/bin/Debug/net10.0/UpdateServer.dll --port 8771 --version "${UPDATE_VERSION:-1.0.0}" \
  --notes "Stand-in update" --mandatory false --file "$work/selmenix-setup.exe" > "$work/update-server.log" &
pids+=($!)
dotnet stubs/AiService/bin/Debug/net10.0/AiService.dll --port 8772 --key "${AI_KEY:-demo-key}" > "$work/ai-service.log" &
pids+=($!)
stubs/ssh-device.sh start || exit 1

config=src/bin/Debug/net48/SelmeNix.exe.config
sed -i -e '/name="UpdateXmlUrl"/,/<\/setting>/ s#<value>[^<]*</value>#<value>http://127.0.0.1:8771/update.xml</value>#' \
       -e '/name="GeminiApiBaseUrl"/,/<\/setting>/ s#<value>[^<]*</value>#<value>http://127.0.0.1:8772/v1beta/</value>#' "$config"
PATH="$root/stubs:$PATH" MONO_IOMAP=all mono src/bin/Debug/net48/SelmeNix.exe
