#!/bin/bash
# Lays out a sample startup folder: pms.mdb (master), pms01.mdb (the company database), its
# PmsArAi01.accdb companion (same tables and rows), all SQLite files, plus the .dbf templates.
# With "accdb" as second argument the master and company files are pms.accdb and pms01.accdb: the
# unattended command-line run works on the companion as a database of the folder's type.
# Usage: make-sample.sh <folder> [mdb|accdb]
set -e
data="$(cd "$(dirname "$0")" && pwd)"
ext="${2:-mdb}"
mkdir -p "$1"
cd "$1"
rm -f pms.mdb pms01.mdb pms.accdb pms01.accdb PmsArAi01.accdb
sqlite3 "pms.$ext" < "$data/pms.sql"
sqlite3 "pms01.$ext" < "$data/company.sql"
sqlite3 PmsArAi01.accdb < "$data/company.sql"
if ls "$data"/dbf/*.dbf >/dev/null 2>&1; then cp "$data"/dbf/*.dbf .; fi
