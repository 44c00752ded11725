#!/bin/sh
# Builds the native stand-ins of 014_nsoftware into ../../014_nsoftware/src/bin/Debug (beside
# nsoftware.BribeNex.dll): libcoredll.so (the one coredll stand-in, stubs/coredll), and
# libiphlpapi.so, which takes SetLastError from it.
set -e
cd "$(dirname "$0")"
OUT=${1:-../../014_nsoftware/src/bin/Debug}
mkdir -p "$OUT"
gcc -shared -fPIC -O2 -o "$OUT/libcoredll.so" ../coredll/native/coredll.c -lpthread
gcc -shared -fPIC -O2 -Wall -o "$OUT/libiphlpapi.so" iphlpapi.c -L"$OUT" -lcoredll -Wl,-rpath,'$ORIGIN'
