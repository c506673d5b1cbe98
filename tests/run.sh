#!/usr/bin/env bash
# Builds the solution and runs all tests under Mono: Xvfb gives the display (when none is set),
# the server stand-in in stubs/server answers the program's web requests.
set -e
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
if [ -z "$DISPLAY" ]; then
  n=97; while [ -e /tmp/.X$n-lock ]; do n=$((n + 1)); done
  Xvfb :$n -screen 0 1280x1024x24 >/dev/null 2>&1 &
  trap 'kill $! 2>/dev/null' EXIT
  export DISPLAY=:$n
  sleep 1
fi
[ -f stubs/server/start.sh ] && bash stubs/server/start.sh
dotnet build GarteBex.slnx -v q -nologo
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
export XUNIT_CONSOLE="$packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
home=$(mktemp -d)
vb=tests/GarteBex.Tests/bin/Debug/net48/GarteBex.Tests.exe
set +e
HOME="$home" mono "$vb" | tee "$home/out.txt"; rc=${PIPESTATUS[0]}
# The deep-link tests need the program started with a link (see tests/GarteBex.Tests/Programm.vb).
HOME="$home" mono "$vb" ebene ev6://3/ | tee -a "$home/out.txt"; [ "${PIPESTATUS[0]}" = 0 ] || rc=1
HOME="$home" mono "$XUNIT_CONSOLE" tests/IxmeTo.Tests/bin/Debug/net48/IxmeTo.Tests.dll -parallel none -noshadow \
  | tee -a "$home/out.txt"; [ "${PIPESTATUS[0]}" = 0 ] || rc=1
# Each of the three runs must close with its summary.
[ "$(grep -c ' Total: ' "$home/out.txt")" = 3 ] || rc=1
awk '/ Total: /{gsub(",","");for(i=1;i<=NF;i++){if($i=="Total:")t+=$(i+1);if($i=="Errors:")e+=$(i+1);if($i=="Failed:")f+=$(i+1)}}
     END{printf "%d passed, %d failed\n", t-e-f, f+e}' "$home/out.txt"
exit $rc
