#!/bin/sh
# Installs the built program into /Pronto as the device holds it: the binaries of every part, the
# native stand-ins and each part's data folder (<part>/data mirrors \Pronto). Plug-ins are already
# named ProntoApp*.dll by their projects. Files are replaced, not written over, so a running program keeps its own.
set -e
cd "$(dirname "$0")"
P=/Pronto
mkdir -p "$P/User" "$P/Applications" "/Storage Card" /Flashdisk /Temp
for b in */src/bin/Debug stubs/*/bin/Debug; do
  [ -d "$b" ] || continue
  find "$b" -maxdepth 1 -type f \( -name '*.dll' -o -name '*.exe' -o -name '*.config' -o -name '*.pdb' \) -exec cp -f --remove-destination {} "$P/" \;
done
for s in stubs/*/native/*.so; do [ -f "$s" ] && cp -f --remove-destination "$s" "$P/"; done
for d in */data stubs/*/data; do [ -d "$d" ] && cp -rf "$d/." "$P/"; done
# The code also plays the beeps from the flash disk (\Flashdisk\Pronto\Beep).
mkdir -p /Flashdisk/Pronto/Beep && cp -f 015_Pronto/data/Beep/* /Flashdisk/Pronto/Beep/
# The DAISY reader starts \pronto\daisy\daisyserver.exe (lower case; /pronto leads to /Pronto).
mkdir -p "$P/daisy" && cp -f stubs/daisyserver/bin/Debug/*.exe stubs/daisyserver/bin/Debug/*.dll "$P/daisy/"
[ -e /pronto ] || ln -s /Pronto /pronto
# The web browser starts only where the HTML engine \Windows\mshtml.dll is (its stand-in note).
mkdir -p /windows && cp -f stubs/WebBrowserService/windows/mshtml.dll /windows/
exit 0
