#!/usr/bin/env bash
# Builds src, stubs and tests and runs the tests.
set -euo pipefail
cd "$(dirname "$0")"
dotnet test tests/Lordaren.Tests
