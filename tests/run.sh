#!/usr/bin/env bash
# Builds every project of the repo, starts the local mail server and runs all tests under Mono
# and Xvfb. Run from anywhere: bash tests/run.sh
set -e
cd "$(dirname "$0")/.."
dotnet build tests/CSharpTests/CSharpTests.csproj
dotnet build tests/VbTests/VbTests.vbproj
if [ "$(id -u)" = 0 ]; then bash mailserver/start.sh; else sudo bash mailserver/start.sh; fi
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
export MONO_IOMAP=all
xvfb-run -a mono "$packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" \
	tests/CSharpTests/bin/Debug/net48/CSharpTests.dll tests/VbTests/bin/Debug/net48/VbTests.dll -parallel none
