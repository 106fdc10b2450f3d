#!/bin/bash
# Builds EldaNix, its tests and the stand-ins in stubs/, starts the Oasis stand-in, and runs the
# tests under Mono in a virtual display. Exits non-zero when a test fails.
set -eo pipefail
cd "$(dirname "$0")/.."
mkdir -p stubs/kernel32/bin
gcc -shared -fPIC -O2 -Wall -o stubs/kernel32/bin/libkernel32.so stubs/kernel32/movefileexw.c
stubs/oasis/start.sh
dotnet build -nologo -v q tests/EldaNix.Tests.vbproj
RUNNER=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
set +e
MONO_IOMAP=all LD_PRELOAD=$PWD/stubs/kernel32/bin/libkernel32.so timeout 1200 xvfb-run -a \
  mono "$RUNNER" tests/bin/Debug/net48/EldaNix.Tests.dll -noshadow 2>&1 | tee tests/bin/last-run.txt
RC=${PIPESTATUS[0]}
set -e
sed -nE 's/.*Total: ([0-9]+), Errors: ([0-9]+), Failed: ([0-9]+).*/echo "xunit: $((\1-\2-\3)) passed, $((\2+\3)) failed"/p' tests/bin/last-run.txt | sh
exit $RC
