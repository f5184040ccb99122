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
# The tests' windows open on an Xvfb of their own.
unset DISPLAY
. stubs/standins.sh
start_standins 99.0.0 "Faster runs" true test-key || exit 1

# Mono takes the application-data folders from XDG_CONFIG_HOME and XDG_DATA_HOME.
XDG_CONFIG_HOME="$work/config" XDG_DATA_HOME="$work/data" PATH="$root/stubs:$PATH" \
  dotnet test tests/SelmeNix.Tests --no-build -nologo 2>&1 | tee "$work/test.log"
status=${PIPESTATUS[0]}
summary=$(grep -E "(Passed|Failed)! +- Failed:" "$work/test.log" | tail -n 1)
passed=$(echo "$summary" | sed -n 's/.*Passed: *\([0-9]*\).*/\1/p')
failed=$(echo "$summary" | sed -n 's/.*Failed: *\([0-9]*\), Passed.*/\1/p')
echo "tests: ${passed:-0} passed, ${failed:-0} failed"
[ -n "$passed" ] && [ "$passed" -gt 0 ] || status=1
exit "$status"
