#!/usr/bin/env bash
# SQL Server's stand-in (not SQL Server): ends the TDS stand-in and its MariaDB by their pids.
here=$(cd "$(dirname "$0")" && pwd)
for pid in "$here/.run/standin.pid" "$here/.run/mariadb.pid"; do
  [ -f "$pid" ] && kill "$(cat "$pid")" 2>/dev/null
  rm -f "$pid"
done
exit 0
