#!/bin/sh
# Builds every part (the solution) and the native stand-ins in stubs/ (each stubs/<name>/native/*.c -> lib<name>.so).
set -e
cd "$(dirname "$0")"
for d in stubs/*/native; do
  [ -d "$d" ] || continue
  name=$(basename "$(dirname "$d")")
  gcc -shared -fPIC -O1 -o "$d/lib$name.so" "$d"/*.c
done
dotnet build NoteTaker.slnx -nologo -v q "$@"
