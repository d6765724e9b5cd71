#!/usr/bin/env bash
# Stand-in for the application's database server: starts a throwaway PostgreSQL on loopback
# (port 54329, run as user postgres, data in /tmp/shopaid-pg) with the database shopaid, and loads
# stubs/schema.sql and stubs/sample.sql into it. Installs Debian's postgresql where it is missing.
# Each run starts afresh.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
bin=$(ls -d /usr/lib/postgresql/*/bin 2>/dev/null | sort -V | tail -n 1 || true)
if [ -z "$bin" ]; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq postgresql >/dev/null
  bin=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)
fi
data=/tmp/shopaid-pg
su postgres -c "$bin/pg_ctl -D $data -m fast -w stop" >/dev/null 2>&1 || true
rm -rf $data
su postgres -c "$bin/initdb -D $data -U postgres --auth=trust -E UTF8 --no-locale" >/dev/null
su postgres -c "$bin/pg_ctl -D $data -l $data/server.log -o '-p 54329 -k /tmp -c listen_addresses=localhost' -w start" >/dev/null
psql -q -h localhost -p 54329 -U postgres -c 'CREATE DATABASE shopaid'
psql -q -h localhost -p 54329 -U postgres -d shopaid -v ON_ERROR_STOP=1 -f "$here/schema.sql" -f "$here/sample.sql"
echo "PostgreSQL is running on localhost:54329 with the database shopaid"
