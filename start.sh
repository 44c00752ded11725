#!/bin/sh
# Builds, installs into /Pronto and starts the note-taker under Mono (under Xvfb with a window manager when there is no display).
set -e
cd "$(dirname "$0")"
here=$(pwd)
[ "$1" = "--no-build" ] || ./build.sh
./install.sh
cd /Pronto
export MONO_IOMAP=all
exec "$here/with-display.sh" mono /Pronto/Notetaker.exe
