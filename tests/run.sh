#!/usr/bin/env bash
# Builds DocuRouter.sln and runs all tests. On a new machine (as root) it first installs what is missing from
# Debian, checks Mono's Visual Basic runtime, starts MariaDB and creates the test database. It ends what it
# started by process id.
set -u
cd "$(dirname "$0")/.."

PACKAGES="mono-complete xvfb xauth mariadb-server unixodbc odbc-mariadb poppler-utils tesseract-ocr tesseract-ocr-eng
tesseract-ocr-deu imagemagick python3-aiosmtpd fonts-dejavu-core xdotool"
MISSING=$(for p in $PACKAGES; do dpkg -s "$p" >/dev/null 2>&1 || echo "$p"; done)
if [ -n "$MISSING" ]; then
    echo "Installing:" $MISSING
    export DEBIAN_FRONTEND=noninteractive
    apt-get update -qq && apt-get install -y -qq $MISSING >/dev/null || { echo "apt-get install failed"; exit 1; }
fi

VB=/usr/lib/mono/gac/Microsoft.VisualBasic/10.0.0.0__b03f5f7f11d50a3a/Microsoft.VisualBasic.dll
[ -f "$VB" ] || { echo "Mono's Visual Basic runtime is missing: $VB"; exit 1; }

# MariaDB: start it when it is not running, and stop it at the end only then.
STARTED_PIDS=""
if ! mariadb-admin ping >/dev/null 2>&1; then
    service mariadb start >/dev/null || { echo "MariaDB does not start"; exit 1; }
    STARTED_PIDS="$(cat /run/mysqld/mysqld.pid)"
fi
cleanup() { for pid in $STARTED_PIDS; do kill "$pid" 2>/dev/null; done; }
trap cleanup EXIT

mariadb -e "CREATE DATABASE IF NOT EXISTS docurouter_test;
  CREATE USER IF NOT EXISTS 'docurouter'@'localhost' IDENTIFIED BY 'docurouter';
  CREATE USER IF NOT EXISTS 'docurouter'@'127.0.0.1' IDENTIFIED BY 'docurouter';
  GRANT ALL ON docurouter_test.* TO 'docurouter'@'localhost';
  GRANT ALL ON docurouter_test.* TO 'docurouter'@'127.0.0.1';" || { echo "Cannot create the test database"; exit 1; }

export MONO_IOMAP=all
dotnet build DocuRouter.sln || exit 1
xvfb-run -a dotnet test DocuRouter.sln --no-build
