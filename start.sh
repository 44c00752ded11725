#!/bin/sh
# Builds, installs into /Pronto and starts the note-taker under Mono (under Xvfb when there is no display).
set -e
cd "$(dirname "$0")"
[ "$1" = "--no-build" ] || ./build.sh
./install.sh
cd /Pronto
export MONO_IOMAP=all
if [ -n "$DISPLAY" ]; then exec mono /Pronto/Notetaker.exe; else exec xvfb-run -a mono /Pronto/Notetaker.exe; fi
