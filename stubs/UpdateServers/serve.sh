#!/usr/bin/env bash
# Stand-in update servers for 002_CheckUpdate: Debian's pyftpdlib serving DIR with the user and password
# written in Form1, and python3 -m http.server serving DIR/public_html, both on 127.0.0.1.
# Lays out DIR/public_html/arquivos/cynevex2016/<edition>/atualizacynevex<m|d|l>.exe (a copy of the
# Installer stand-in) where missing. Usage: serve.sh DIR [FTPPORT [HTTPPORT]]; stops both on exit.
set -eu
here=$(cd "$(dirname "$0")" && pwd)
dir=$1; ftp=${2:-2121}; http=${3:-8021}
for e in marceneiro:m design:d light:l; do
    d="$dir/public_html/arquivos/cynevex2016/${e%:*}"
    [ -f "$d/atualizacynevex${e#*:}.exe" ] || { mkdir -p "$d"; cp "$here/bin/Installer.exe" "$d/atualizacynevex${e#*:}.exe"; }
done
trap 'exit' INT TERM
trap 'kill $(jobs -p) 2>/dev/null' EXIT
/usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p "$ftp" -d "$dir" -u FTP_USERNAME_PLACEHOLDER -P FTP_PASSWORD_PLACEHOLDER &
/usr/bin/python3 -m http.server "$http" --bind 127.0.0.1 --directory "$dir/public_html" &
wait
