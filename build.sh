#!/usr/bin/env bash
# Builds every part, stubs/ included, and runs all the tests: bash build.sh
set -uo pipefail
cd "$(dirname "$0")"
for lib in vorbenc vorbdec; do    # the native Vorbis stand-ins, copied next to each exe by the build
    gcc -shared -fPIC -O2 -o stubs/vorbis/lib$lib.so stubs/vorbis/$lib.c -lvorbisenc -lvorbis -logg -lm || exit 1
done
dotnet build all.slnx -nologo -v q || exit 1
runner="$(dotnet nuget locals global-packages -l | sed "s/^global-packages: //")xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
export MONO_IOMAP=all HOME="$(mktemp -d)"    # tests keep their registry values apart
cd tests/bin/Debug/net48
xvfb-run -a mono "$runner" Tests.exe -noshadow | tee /tmp/xunit.log
rc=${PIPESTATUS[0]}
awk '/Tests  Total:/{gsub(",","");t=$3;e=$5;f=$7;s=$9; printf "%d passed, %d failed, %d skipped\n", t-e-f-s, e+f, s}' /tmp/xunit.log
exit $rc
