#!/usr/bin/env bash
# The database stand-in: MariaDB on 127.0.0.1 (port $DBBRIDGE_PORT, default 3307) with its own data folder .db/.
#   scripts/db.sh start    start it unless it answers (a new data folder gets the schema)
#   scripts/db.sh schema   drop and re-create the library's databases from src/InovarRecorrenteDAL/schema.sql
set -euo pipefail
cd "$(dirname "$0")/.."
PORT="${DBBRIDGE_PORT:-3307}"
DB_DIR="$PWD/.db"
CLIENT=(mariadb --protocol=TCP -h127.0.0.1 -P"$PORT" -uroot)

running() { mariadb-admin --protocol=TCP -h127.0.0.1 -P"$PORT" -uroot ping >/dev/null 2>&1; }

schema() {
    "${CLIENT[@]}" -e "DROP DATABASE IF EXISTS Recorrente; DROP DATABASE IF EXISTS Ident; DROP DATABASE IF EXISTS Imagens;
                       DROP DATABASE IF EXISTS UtilizadoresMaisPermissoes; DROP DATABASE IF EXISTS Estatistica;"
    "${CLIENT[@]}" < src/InovarRecorrenteDAL/schema.sql
}

start() {
    running && return 0
    local fresh=0
    if [ ! -d "$DB_DIR/data/mysql" ]; then
        mkdir -p "$DB_DIR"
        mariadb-install-db --no-defaults --datadir="$DB_DIR/data" --auth-root-authentication-method=normal \
            --user="$(whoami)" > "$DB_DIR/install.log" 2>&1
        fresh=1
    fi
    # A private test instance on the loopback only: it takes any user and password (skip-grant-tables).
    nohup mariadbd --no-defaults --datadir="$DB_DIR/data" --port="$PORT" --bind-address=127.0.0.1 \
        --socket="$DB_DIR/mariadb.sock" --pid-file="$DB_DIR/mariadb.pid" --user="$(whoami)" --skip-grant-tables \
        --lower-case-table-names=1 --character-set-server=utf8mb4 --collation-server=utf8mb4_general_ci \
        --sql-mode=NO_BACKSLASH_ESCAPES,NO_ENGINE_SUBSTITUTION > "$DB_DIR/mariadb.log" 2>&1 &
    for _ in $(seq 1 60); do running && break; sleep 0.5; done
    running || { cat "$DB_DIR/mariadb.log"; exit 1; }
    if [ "$fresh" = 1 ]; then schema; fi
}

case "${1:-start}" in
    start) start ;;
    schema) schema ;;
    *) echo "usage: $0 start|schema" >&2; exit 2 ;;
esac
