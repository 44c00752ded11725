#!/bin/sh
# Builds everything, then runs both xunit projects (tests/CsTests, tests/VbTests) under Mono and Xvfb.
set -e
cd "$(dirname "$0")"
./build.sh
xvfb-run -a dotnet test NoteTaker.slnx -nologo --no-build "$@"
