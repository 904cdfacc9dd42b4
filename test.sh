#!/usr/bin/env bash
# Starts the site (start.sh), installs Chromium for the page's own scripts, then runs the tests in tests/ against the site.
set -e
cd "$(dirname "$0")"
bash start.sh
dpkg -s chromium >/dev/null 2>&1 || { apt-get update -qq; DEBIAN_FRONTEND=noninteractive apt-get install -y -qq chromium >/dev/null; }
dotnet test tests/Tests.vbproj -nologo
