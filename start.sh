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
dotnet build src -v q -nologo >/dev/null || exit 1
. stubs/standins.sh
start_standins "${UPDATE_VERSION:-1.0.0}" "Stand-in update" false "${AI_KEY:-demo-key}" || exit 1
echo "Display $DISPLAY"

config=src/bin/Debug/net48/SelmeNix.exe.config
sed -i -e '/name="UpdateXmlUrl"/,/<\/setting>/ s#<value>[^<]*</value>#<value>http://127.0.0.1:8771/update.xml</value>#' \
       -e '/name="GeminiApiBaseUrl"/,/<\/setting>/ s#<value>[^<]*</value>#<value>http://127.0.0.1:8772/v1beta/</value>#' "$config"
PATH="$root/stubs:$PATH" mono src/bin/Debug/net48/SelmeNix.exe
