#!/bin/bash
# Lays out a sample startup folder: pms.mdb (master), pms01.mdb (the company database), its
# PmsArAi01.accdb companion (same tables and rows), all SQLite files, plus the .dbf templates.
# Usage: make-sample.sh <folder>
set -e
data="$(cd "$(dirname "$0")" && pwd)"
mkdir -p "$1"
cd "$1"
rm -f pms.mdb pms01.mdb PmsArAi01.accdb
sqlite3 pms.mdb < "$data/pms.sql"
sqlite3 pms01.mdb < "$data/company.sql"
sqlite3 PmsArAi01.accdb < "$data/company.sql"
if ls "$data"/dbf/*.dbf >/dev/null 2>&1; then cp "$data"/dbf/*.dbf .; fi
