#!/usr/bin/env bash
# Lays out an install folder PARENT/CyneVex\EDITION (EDITION: cynevex16m, cynevex16d or cynevex16l) holding
# CheckUpdate.exe with a CheckUpdate.exe.config pointing at the stand-in servers on 127.0.0.1.
# Without MONO_IOMAP a backslash is a plain character, so the program's "folder\file" files are made in
# PARENT under those names: links in the install folder show them there, and CyneVex/EDITION links to the
# install folder for Process.Start, which reads the backslash as a slash.
# Usage: install.sh PARENT EDITION FTPPORT HTTPPORT; then run: env -u MONO_IOMAP mono "PARENT/CyneVex\EDITION/CheckUpdate.exe"
set -eu
here=$(cd "$(dirname "$0")" && pwd)
p=$1; e=$2; inst="CyneVex\\$e"
mkdir -p "$p/$inst" "$p/CyneVex"
cp "$here"/../../002_CheckUpdate/src/bin/*.exe "$here"/../../002_CheckUpdate/src/bin/*.dll "$p/$inst/"
sed -e "s|http://www.updates.example/|http://127.0.0.1:$4/|; s|ftp://ftp.updates.example/|ftp://127.0.0.1:$3/|" \
    "$here/../../002_CheckUpdate/src/bin/CheckUpdate.exe.config" > "$p/$inst/CheckUpdate.exe.config"
ln -sfn "../$inst" "$p/CyneVex/$e"
for f in CheckUpdate.txt atualizacynevexm.exe atualizacynevexd.exe atualizacynevexl.exe; do ln -sfn "../$inst\\$f" "$p/$inst/$f"; done
