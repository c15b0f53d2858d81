#!/usr/bin/env bash
# Starts the SQL Server stand-in: MariaDB with a fresh VPMSER database (schema.sql, no rows) and
# its user, then the TDS listener (built by the solution's build) in the background on 127.0.0.1.
# Usage: stubs/SqlServer/start.sh [port]   (default 14330; the listener's pid is in $TMPDIR/sqlserver-standin-<port>.pid)
# Connection string: Data Source=127.0.0.1,<port>;Initial Catalog=VPMSER;User ID=vpmser;Password=vpmser
set -euo pipefail
here="$(cd "$(dirname "$0")" && pwd)"
port="${1:-14330}"
run="${TMPDIR:-/tmp}"

if ! command -v mariadbd >/dev/null; then
  apt-get update -q >/dev/null && apt-get install -y -q mariadb-server >/dev/null
fi
if ! mariadb-admin ping >/dev/null 2>&1; then
  service mariadb start >/dev/null 2>&1 || (mysqld_safe >/dev/null 2>&1 &)
  for _ in $(seq 60); do mariadb-admin ping >/dev/null 2>&1 && break; sleep 0.5; done
fi

mariadb <<'SQL'
DROP DATABASE IF EXISTS VPMSER;
CREATE DATABASE VPMSER CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;
CREATE USER IF NOT EXISTS 'vpmser'@'localhost' IDENTIFIED BY 'vpmser';
CREATE USER IF NOT EXISTS 'vpmser'@'127.0.0.1' IDENTIFIED BY 'vpmser';
GRANT ALL ON VPMSER.* TO 'vpmser'@'localhost';
GRANT ALL ON VPMSER.* TO 'vpmser'@'127.0.0.1';
SQL
mariadb VPMSER < "$here/schema.sql"

exe="$(ls -t "$here"/bin/*/SqlServerStandIn.exe 2>/dev/null | head -1 || true)"
[ -n "$exe" ] || { echo "SqlServerStandIn.exe not built: build the solution first" >&2; exit 1; }
pidfile="$run/sqlserver-standin-$port.pid"
if [ -f "$pidfile" ]; then kill "$(cat "$pidfile")" 2>/dev/null || true; sleep 0.5; fi
nohup mono "$exe" "$port" > "$run/sqlserver-standin-$port.log" 2>&1 &
echo $! > "$pidfile"
for _ in $(seq 60); do
  if (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; then echo "SQL Server stand-in listening on 127.0.0.1:$port"; exit 0; fi
  sleep 0.5
done
echo "SQL Server stand-in did not start; see $run/sqlserver-standin-$port.log" >&2
exit 1
