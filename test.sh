#!/usr/bin/env bash
# Starts the site (start.sh), then runs the tests in tests/ against it.
set -e
cd "$(dirname "$0")"
bash start.sh
dotnet test tests/Tests.vbproj -nologo
