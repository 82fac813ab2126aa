#!/usr/bin/env bash
# Builds every part and runs every test suite; exits non-zero when a build or a test fails.
set -euo pipefail
cd "$(dirname "$0")"

dotnet build wcme/src/DalroLor.vbproj
dotnet build DalroLor/tests/DalroLor.Tests.vbproj
dotnet build wcme/tests/wcme.Tests.vbproj
dotnet build ELDENIA.Database/example/ELDENIADatabase.Example.csproj

# The VB suites run on Mono under a virtual display; the runner sits in the program tests' folder,
# where the registration wizard stand-in is.
xvfb-run -a mono wcme/tests/bin/Debug/net48/xunit.console.exe \
    DalroLor/tests/bin/Debug/net48/DalroLor.Tests.dll \
    wcme/tests/bin/Debug/net48/wcme.Tests.dll
dotnet test ELDENIA.Database/tests/ELDENIADatabase.Tests.csproj
