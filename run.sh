#!/usr/bin/env bash
# Sets up this Debian machine for TelviVik and runs it:
#   bash run.sh test     installs what is missing, starts PostgreSQL, loads the schema into a fresh
#                        database, builds, and runs the tests under Xvfb (with a window manager).
#   bash run.sh example  the same set-up, then builds and starts the example on the display ($DISPLAY).
set -euo pipefail
cd "$(dirname "$0")"
mode=${1:-test}

pkgs="mono-complete xvfb matchbox-window-manager fonts-crosextra-carlito unixodbc odbc-postgresql postgresql locales"
missing=$(for p in $pkgs; do dpkg -s "$p" >/dev/null 2>&1 || echo "$p"; done)
if [ -n "$missing" ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $missing
fi
if ! locale -a | grep -qx 'pt_BR.utf8'; then
  sed -i 's/^# *pt_BR.UTF-8 UTF-8/pt_BR.UTF-8 UTF-8/' /etc/locale.gen
  locale-gen
fi
export LANG=pt_BR.UTF-8 DOTNET_CLI_UI_LANGUAGE=en   # the library writes and reads dates as dd/mm/yyyy

read -r ver cluster _ status _ < <(pg_lsclusters -h | head -n 1)
[ "$status" = online ] || pg_ctlcluster "$ver" "$cluster" start
runuser -u postgres -- psql -q -v ON_ERROR_STOP=1 <<'SQL'
DROP DATABASE IF EXISTS telvivik;
DO $$BEGIN IF NOT EXISTS (SELECT FROM pg_roles WHERE rolname = 'telvivik') THEN
  CREATE ROLE telvivik LOGIN PASSWORD 'telvivik'; END IF; END$$;
CREATE DATABASE telvivik OWNER telvivik;
SQL
PGPASSWORD=telvivik psql -q -h localhost -U telvivik -d telvivik -v ON_ERROR_STOP=1 -f src/schema.sql

if [ "$mode" = example ]; then
  dotnet build example -v q -nologo
  exec mono example/bin/Debug/net48/Example.exe
fi

dotnet build tests -v q -nologo
xvfb-run -a -s "-screen 0 1024x768x24" sh -c \
  'matchbox-window-manager -use_titlebar no & sleep 1; dotnet test tests --no-build -- RunConfiguration.TestSessionTimeout=1800000; rc=$?; kill $!; exit $rc' | tee /tmp/telvivik-test.log
grep -o 'Failed: *[0-9]*, Passed: *[0-9]*' /tmp/telvivik-test.log | awk '{ print "tests: " $4 " passed, " $2+0 " failed" }'
