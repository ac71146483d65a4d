#!/usr/bin/env bash
# Starts the program; the database is kept between starts (db/ is loaded only when it is absent).
. "$(dirname "$0")/scripts/setup.sh"
$DB -e 'use H0318MH' 2>/dev/null || load_db
dotnet build "$ROOT/src/H0318MH.vbproj" -nologo -v q
cd "$ROOT/src/bin/Debug/net48"
exec mono H0318MH.exe "$@"
