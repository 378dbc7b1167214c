#!/bin/bash
# Builds both programs, their stand-ins and the tests, and runs the tests under Xvfb against the
# test databases camtest and saptest on the project's MariaDB server.
set -e
cd "$(dirname "$0")/.."
bash db/start.sh camtest saptest
dotnet build tests/CamSapTests -nologo -v q
export MONO_IOMAP=all SystemDrive=C: SystemRoot='C:\Windows' WinDir='C:\Windows' LC_ALL=C.UTF-8
out=tests/CamSapTests/bin/Debug/net48
# The window's layout files and settings go to a folder of the test run, not the user's.
export XDG_DATA_HOME="$PWD/$out/data"
# A message box nobody answers would wait for ever. The tests run in the runner's own process: under
# Mono its separate agent now and then dies on its way out and fails a run whose tests all passed.
# -noreset: a display that resets whenever its last window closes refuses the next program for a moment.
timeout 900 xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/nunit.consolerunner/3.16.3/tools/nunit3-console.exe" \
  "$out/CamSapTests.dll" --noheader --inprocess --work="$out" "$@"
