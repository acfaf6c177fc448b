#!/usr/bin/env bash
# Builds everything and runs the tests under Mono and Xvfb; ends with the line "N passed, N failed".
set -eo pipefail
cd "$(dirname "$0")/.."
export LANG=en_US.UTF-8 MONO_IOMAP=all
unset LC_ALL
dotnet build PDExpress.slnx -nologo -v q -clp:ErrorsOnly
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
export MONO_REGISTRY_PATH=$(mktemp -d)
mkdir -p "$MONO_REGISTRY_PATH/LocalMachine/software/odbc/odbc.ini"
# A display of its own: the first free number from 90, ready once its socket is there.
display=90
while [ -e /tmp/.X$display-lock ]; do display=$((display + 1)); done
Xvfb :$display -screen 0 1280x1024x24 -nolisten tcp >/dev/null 2>&1 &
xvfb=$!
trap 'kill $xvfb' EXIT
until [ -S /tmp/.X11-unix/X$display ]; do sleep 0.1; done
status=0
DISPLAY=:$display mono "$runner" tests/bin/Debug/net48/Tests.dll -noshadow -noappdomain -xml tests/bin/results.xml || status=$?
sed -n 's/.*<assembly [^>]*passed="\([0-9]*\)" failed="\([0-9]*\)".*/\1 passed, \2 failed/p' tests/bin/results.xml
exit $status
