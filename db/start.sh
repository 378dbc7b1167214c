#!/bin/bash
# Starts a private MariaDB server on 127.0.0.1 (own data folder and port, no system service) and
# loads the CAM and ERP schemas into two databases, CAMDB and SAPDB (default: cam and sap).
# Existing tables and rows stay. Usage: db/start.sh [CAMDB SAPDB]
set -e
here=$(cd "$(dirname "$0")" && pwd)
D=${CAMSAP_DB_DIR:-/tmp/camsap-db}
PORT=${CAMSAP_DB_PORT:-3406}
SQL="mariadb --no-defaults -h127.0.0.1 -P$PORT -uroot"
if ! mariadb-admin --no-defaults -h127.0.0.1 -P$PORT -uroot ping >/dev/null 2>&1; then
  if [ ! -d "$D/mysql" ]; then
    mkdir -p "$D"
    mariadb-install-db --no-defaults --datadir="$D" --user=root --auth-root-authentication-method=normal --skip-test-db >"$D.install.log" 2>&1
  fi
  mariadbd --no-defaults --datadir="$D" --socket="$D.sock" --pid-file="$D.pid" --port=$PORT \
    --bind-address=127.0.0.1 --lower-case-table-names=1 --user=root --log-error="$D.err" \
    --character-set-server=utf8mb4 --collation-server=utf8mb4_bin >"$D.out" 2>&1 &
  for i in $(seq 300); do
    mariadb-admin --no-defaults -h127.0.0.1 -P$PORT -uroot ping >/dev/null 2>&1 && break
    sleep 0.1
  done
fi
for pair in "${1:-cam}:cam.sql" "${2:-sap}:sap.sql"; do
  db=${pair%%:*}
  $SQL -e "CREATE DATABASE IF NOT EXISTS \`$db\` CHARACTER SET utf8mb4 COLLATE utf8mb4_bin"
  $SQL "$db" < "$here/${pair#*:}"
done
echo "MariaDB on 127.0.0.1:$PORT, databases ${1:-cam} and ${2:-sap}"
