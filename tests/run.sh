#!/bin/bash
# Builds the library and its tests, then runs them under Mono on a virtual display, with the
# print queue of .ci/printer running.
set -e
cd "$(dirname "$0")"
bash ../.ci/printer
dotnet build SellaVia.Tests.vbproj -nologo -v q
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
MONO_IOMAP=all xvfb-run -a mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
    bin/Debug/net48/SellaVia.Tests.dll -parallel none -noshadow "$@"
