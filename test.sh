#!/usr/bin/env bash
# Builds everything and runs the tests against a freshly loaded database.
. "$(dirname "$0")/scripts/setup.sh"
$DB -e 'DROP DATABASE IF EXISTS H0318MH; DROP USER IF EXISTS h0318mh@localhost, h0318mh@`127.0.0.1`'
load_db
dotnet build "$ROOT/tests/H0318MH.Tests.vbproj" -nologo -v q
OUT="$ROOT/tests/bin/Debug/net48"
cp -n "$HOME"/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/* "$OUT"/
mono "$OUT/xunit.console.exe" "$OUT/H0318MH.Tests.dll" -noshadow -noappdomain -parallel none "$@"
