#!/usr/bin/env bash
# Runs the library's example against the database (starting MariaDB when it isn't running).
set -euo pipefail
cd "$(dirname "$0")/.."
scripts/install.sh
scripts/db.sh start
dotnet build example/Example.vbproj -c Release -nologo -v q
mono example/bin/Release/net48/Example.exe
