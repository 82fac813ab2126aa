#!/usr/bin/env bash
# Builds every part and runs every test suite; exits non-zero when a build or a test fails.
set -euo pipefail
cd "$(dirname "$0")"

dotnet build 003_DalroLor/src/DalroLor.vbproj
dotnet build 001_DalroLor/tests/DalroLor.Tests.vbproj
dotnet build 003_DalroLor/tests/wcme.Tests.vbproj
dotnet build 002_ELDENIADatabase/example/ELDENIADatabase.Example.csproj

# The VB suites run on Mono under a virtual display; the runner sits in the program tests' folder,
# where the registration wizard stand-in is.
xvfb-run -a mono 003_DalroLor/tests/bin/Debug/net48/xunit.console.exe \
    001_DalroLor/tests/bin/Debug/net48/DalroLor.Tests.dll \
    003_DalroLor/tests/bin/Debug/net48/wcme.Tests.dll
dotnet test 002_ELDENIADatabase/tests/ELDENIADatabase.Tests.csproj
