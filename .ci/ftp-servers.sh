#!/bin/sh
# FTP server for the tests (002's FtpClient): Debian's pyftpdlib on 127.0.0.1:2121, one user
# "pronto" with password "pronto-ftp", home folder /tmp/ftp-test-home, write access.
# Idempotent: installs the package only when missing and starts the server only when the port
# does not answer; waits until it answers. (The Dropbox stand-in is started by the tests in-process.)
set -e
PORT=2121
HOME_DIR=/tmp/ftp-test-home
PY=/usr/bin/python3
if ! $PY -c 'import pyftpdlib' 2>/dev/null; then
  export DEBIAN_FRONTEND=noninteractive
  apt-get update -q
  apt-get install -y -q python3-pyftpdlib
fi
answers() {
  $PY -c "import socket,sys; s=socket.socket(); s.settimeout(1); sys.exit(s.connect_ex(('127.0.0.1', $PORT)))"
}
if ! answers; then
  mkdir -p "$HOME_DIR"
  nohup $PY -m pyftpdlib -i 127.0.0.1 -p $PORT -w -d "$HOME_DIR" -u pronto -P pronto-ftp \
    >/tmp/ftp-test-server.log 2>&1 &
  n=0
  until answers; do
    n=$((n + 1))
    if [ $n -gt 100 ]; then echo "FTP server did not start:"; cat /tmp/ftp-test-server.log; exit 1; fi
    sleep 0.1
  done
fi
echo "FTP server on 127.0.0.1:$PORT"
