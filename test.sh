#!/usr/bin/env bash
# Builds everything (build.sh) and runs all tests under Mono with nunit3-console; form tests need
# an X display (DISPLAY, e.g. Xvfb), the serial tests socat.
set -e
cd "$(dirname "$0")"
./build.sh
export MONO_IOMAP=all LANG=C LD_LIBRARY_PATH=$PWD/stubs/lib FONTCONFIG_FILE=$PWD/fonts.conf
console=$(ls ~/.nuget/packages/nunit.consolerunner/3.22.0/tools/nunit3-console.exe)
mono "$console" tests/VbTests/bin/VbTests.dll tests/CsTests/bin/CsTests.dll --inprocess --noresult "$@"
