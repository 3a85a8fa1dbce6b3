#!/usr/bin/env bash
# Builds and passes the tests on a clean checkout: installs what is missing, starts MariaDB and the site, runs the tests.
set -euo pipefail
cd "$(dirname "$0")"
if ! command -v fastcgi-mono-server4 >/dev/null || ! command -v mariadbd >/dev/null || ! command -v nginx >/dev/null; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete mono-fastcgi-server4 nginx-light mariadb-server >/dev/null
fi
./start.sh
dotnet test tests/Tests.vbproj
