#!/usr/bin/env bash
# Sets up the local database, loads the example's sample and runs the example.
set -euo pipefail
cd "$(dirname "$0")"
bash ../db/setup.sh
mariadb < sample.sql
dotnet run --project Example.vbproj
