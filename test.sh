#!/usr/bin/env bash
# Sets up the local database, then builds src, stubs and tests and runs the tests.
set -euo pipefail
cd "$(dirname "$0")"
bash db/setup.sh
dotnet test tests/Lordaren.Tests
