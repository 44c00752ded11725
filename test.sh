#!/bin/sh
# Builds everything, installs it into /Pronto (the tests read its data there), then runs both xunit projects (tests/CsTests, tests/VbTests) under Mono and Xvfb.
set -e
cd "$(dirname "$0")"
./build.sh
./install.sh
export MONO_IOMAP=all
./with-display.sh dotnet test NoteTaker.slnx -nologo --no-build "$@"
