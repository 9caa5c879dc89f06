#!/usr/bin/env bash
# SQL Server's stand-in (not SQL Server): starts a private MariaDB on loopback, loads the schema
# from DataLayer/db/*.sql into a fresh BlackJack database, then starts the TDS stand-in in
# front of it and waits until both answer. stop.sh ends both.
set -euo pipefail
export PATH="$PATH:/usr/sbin:/sbin"
here=$(cd "$(dirname "$0")" && pwd)
root=$(cd "$here/../.." && pwd)
run="$here/.run"
TDS_PORT=${TDS_PORT:-1433}
MARIA_PORT=${MARIA_PORT:-3307}
mkdir -p "$run"
sql=(mariadb --no-defaults --socket="$run/mysql.sock" -uroot)

alive() { [ -f "$1" ] && kill -0 "$(cat "$1")" 2>/dev/null; }

if ! alive "$run/mariadb.pid"; then
  if [ ! -d "$run/data/mysql" ]; then
    mariadb-install-db --no-defaults --datadir="$run/data" --user=root \
      --auth-root-authentication-method=socket >"$run/install.log" 2>&1
  fi
  mariadbd --no-defaults --user=root --datadir="$run/data" --socket="$run/mysql.sock" \
    --port="$MARIA_PORT" --bind-address=127.0.0.1 --pid-file="$run/mariadb.pid" \
    --log-error="$run/mariadb.err" --lower-case-table-names=1 \
    --sql-mode=NO_ENGINE_SUBSTITUTION --character-set-server=utf8mb4 >/dev/null 2>&1 &
  for _ in $(seq 60); do "${sql[@]}" -e 'SELECT 1' >/dev/null 2>&1 && break; sleep 0.5; done
fi
"${sql[@]}" -e 'SELECT 1' >/dev/null

"${sql[@]}" <<'SQL'
DROP DATABASE IF EXISTS BlackJack;
CREATE DATABASE BlackJack CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS 'blackjack'@'127.0.0.1' IDENTIFIED BY 'blackjack';
CREATE USER IF NOT EXISTS 'blackjack'@'localhost' IDENTIFIED BY 'blackjack';
GRANT ALL ON BlackJack.* TO 'blackjack'@'127.0.0.1';
GRANT ALL ON BlackJack.* TO 'blackjack'@'localhost';
SQL
for f in "$root"/DataLayer/db/*.sql; do
  "${sql[@]}" BlackJack <"$f"
done

# A running stand-in is replaced: it keeps what it learned of the procedures it has called.
if alive "$run/standin.pid"; then
  kill "$(cat "$run/standin.pid")"
  while alive "$run/standin.pid"; do sleep 0.1; done
fi
dotnet build "$here/SqlServerStandIn.csproj" -c Release -o "$run/bin" >"$run/build.log" 2>&1 \
  || { cat "$run/build.log"; exit 1; }
nohup dotnet "$run/bin/SqlServerStandIn.dll" "$TDS_PORT" "$MARIA_PORT" >"$run/standin.log" 2>&1 &
echo $! >"$run/standin.pid"
for _ in $(seq 60); do
  (exec 3<>"/dev/tcp/127.0.0.1/$TDS_PORT") 2>/dev/null && { echo "stand-in ready on 127.0.0.1:$TDS_PORT"; exit 0; }
  sleep 0.5
done
echo "stand-in did not answer on $TDS_PORT" >&2
cat "$run/standin.log" >&2
exit 1
