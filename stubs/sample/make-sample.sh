#!/usr/bin/env bash
# Makes a sample standing in for the installed estimating product and for the update kit
# (the product is a host program and is not rebuilt here), as SQLite files under the .mdb
# names that the program opens.
#   make-sample.sh FOLDER [BUILT-PROGRAM-FOLDER]
# FOLDER/kit:  the built program, LpInst.xml and the kit's release databases (no licence list)
# FOLDER/inst: the installation (InstList.ini, the product's exe, File\...)
# and LandPlan/LpML2000.xml in the temp folder (TMPDIR, else /tmp) pointing at FOLDER/inst.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
out=$(mkdir -p "$1" && cd "$1" && pwd)
built=${2:-$here/../../src/bin/Debug/net48}
kit=$out/kit
inst=$out/inst
mkdir -p "$kit" "$inst/File/2024年度" "$inst/File/2025年度"

db() { rm -f "$2"; sqlite3 "$2" < "$here/$1.sql"; }

cp -r "$built"/. "$kit"/
for f in LpData2025R0803 LpVal2025R0803 LpPackage2025R0803 LpExp2025R0802 LpSet2025R0802 \
         LpData2025R0804 LpVal2025R0804 LpExp2025R0804; do
  db "$f" "$kit/$f.mdb"
done

printf 'CdNo,12345678\r\nKeyCode,87654321\r\n' > "$inst/InstList.ini"
exe=$(sed -n 's:.*<ExeName>\(.*\)</ExeName>.*:\1:p' "$kit/LpInst.xml")
: > "$inst/$exe"
for f in LpSet LpSetMinPrice LpPackage; do db "$f" "$inst/File/$f.mdb"; done
for y in 2024 2025; do
  for f in LpCri LpExp LpVal; do
    db "$f" "$inst/File/${y}年度/$f.mdb"
    sqlite3 "$inst/File/${y}年度/$f.mdb" "UPDATE Version SET Ver='$y,1,0'"
  done
done

xml=${TMPDIR:-/tmp}/LandPlan
mkdir -p "$xml"
printf '<?xml version="1.0" encoding="shift_jis"?>\r\n<Root><ML2025><InstPath>%s/</InstPath><UpdateDay>2000/01/01</UpdateDay></ML2025></Root>\r\n' "$inst" > "$xml/LpML2000.xml"
echo "kit: $kit"
echo "installation: $inst"
