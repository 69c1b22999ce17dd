#!/bin/bash
# Stand-in for the DB2 server of the web components: MariaDB on 127.0.0.1 port 50000 (the
# code's default DB2 port) with database ISECDB (binary collation: DB2 compares text
# case-sensitively) and user isec / password (the code's defaults). Loads
# 002_TORDALORWebComponents/src/DataAccess/ISECDB.sql, translating only DB2's identity clause.
# The data folder lies outside the repository (ISECDB_DATA, default /tmp/isecdb-mariadb).
# A server already running is kept; the ISECDB schema is dropped and loaded anew on every call.
set -eu
cd "$(dirname "$0")/.."
DATA=${ISECDB_DATA:-/tmp/isecdb-mariadb}
SOCK=$DATA/mariadbd.sock
PORT=50000

ping() { mariadb-admin --socket="$SOCK" -uroot ping >/dev/null 2>&1; }

if ! ping; then
    if [ ! -d "$DATA/db/mysql" ]; then
        mkdir -p "$DATA/db"
        mariadb-install-db --user=root --datadir="$DATA/db" --auth-root-authentication-method=normal \
            >"$DATA/install.log" 2>&1
    fi
    setsid mariadbd --user=root --datadir="$DATA/db" --socket="$SOCK" --port=$PORT \
        --bind-address=127.0.0.1 --pid-file="$DATA/mariadbd.pid" --log-error="$DATA/error.log" \
        </dev/null >/dev/null 2>&1 &
    for _ in $(seq 60); do
        ping && break
        sleep 1
    done
    ping || { echo "start-db2.sh: mariadbd did not start, see $DATA/error.log" >&2; exit 1; }
fi

mariadb --socket="$SOCK" -uroot <<'SQL'
DROP DATABASE IF EXISTS ISECDB;
CREATE DATABASE ISECDB CHARACTER SET utf8mb4 COLLATE utf8mb4_bin;
CREATE USER IF NOT EXISTS 'isec'@'%' IDENTIFIED BY 'password';
CREATE USER IF NOT EXISTS 'isec'@'localhost' IDENTIFIED BY 'password';
GRANT ALL ON ISECDB.* TO 'isec'@'%';
GRANT ALL ON ISECDB.* TO 'isec'@'localhost';
SQL
sed 's/GENERATED ALWAYS AS IDENTITY/AUTO_INCREMENT/' 002_TORDALORWebComponents/src/DataAccess/ISECDB.sql \
    | mariadb --socket="$SOCK" -uroot ISECDB
echo "DB2 stand-in: MariaDB on 127.0.0.1:$PORT, database ISECDB loaded"
