#!/usr/bin/env bash
# Starts Facility Tares: builds it, creates any missing database file from the shipped schema
# (data/*.db from src/Database/*.sql) and the settings file Tares.ini beside the exe, then runs
# it with Mono (under Xvfb when no display is set). Arguments go to the program, e.g. /U_admin /P_admin.
set -e
cd "$(dirname "$0")"
ROOT=$PWD
OUT=src/bin/Debug/net48
dotnet build src/Tares.vbproj -nologo -v q >/dev/null
mkdir -p data/Archivio
for db in Tares Tarsu Catasto Docfa Gallarex; do
  [ -f "data/$db.db" ] || sqlite3 "data/$db.db" < "src/Database/$db.sql"
done
if [ ! -f "$OUT/Tares.ini" ]; then
  cat > "$OUT/Tares.ini" <<INI
Comune=Esempio
NomeDatabase=$ROOT/data/Tares.db
PathFile=$ROOT/data
Connessione.Tarsu=$ROOT/data/Tarsu.db
Connessione.Catasto=$ROOT/data/Catasto.db
Connessione.Docfa=$ROOT/data/Docfa.db
Connessione.Gallarex=$ROOT/data/Gallarex.db
INI
fi
export MONO_IOMAP=all LANG=it_IT.UTF-8
cd "$OUT"
if [ -z "$DISPLAY" ]; then
  exec xvfb-run -a mono Tares.exe "$@"
else
  exec mono Tares.exe "$@"
fi
