#!/usr/bin/env bash
# Starts the MariaDB server that the tests and the example use, on 127.0.0.1, and makes the
# database afresh from db/schema.sql, then loads each SQL file given as an argument into it.
# Settings: INVENTORY_DB_PORT (3316), INVENTORY_DB_DIR (/tmp/inventory-mariadb),
# INVENTORY_DB_NAME (inventory). A second run reuses the server that is running.
set -euo pipefail
port=${INVENTORY_DB_PORT:-3316}
dir=${INVENTORY_DB_DIR:-/tmp/inventory-mariadb}
name=${INVENTORY_DB_NAME:-inventory}
here=$(cd "$(dirname "$0")" && pwd)

if ! command -v mariadbd >/dev/null; then
  apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y mariadb-server
fi
sql() { mariadb --protocol=tcp -h 127.0.0.1 -P "$port" -u root "$@"; }

if ! sql -e 'SELECT 1' >/dev/null 2>&1; then
  if [ ! -d "$dir/data/mysql" ]; then
    mkdir -p "$dir/data"
    mariadb-install-db --datadir="$dir/data" --user=root --lower-case-table-names=1 \
      --auth-root-authentication-method=normal --skip-test-db >"$dir/install.log" 2>&1
  fi
  mariadbd --datadir="$dir/data" --user=root --lower-case-table-names=1 --bind-address=127.0.0.1 \
    --port="$port" --socket="$dir/mariadb.sock" --pid-file="$dir/mariadb.pid" \
    --log-error="$dir/error.log" >/dev/null 2>&1 &
  for _ in $(seq 60); do sql -e 'SELECT 1' >/dev/null 2>&1 && break; sleep 1; done
  sql -e 'SELECT 1' >/dev/null || { cat "$dir/error.log"; exit 1; }
fi

sql -e "DROP DATABASE IF EXISTS \`$name\`; CREATE DATABASE \`$name\` CHARACTER SET utf8mb4"
for f in "$here/schema.sql" "$@"; do sql "$name" < "$f"; done
echo "database $name ready on 127.0.0.1:$port"
