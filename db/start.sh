#!/usr/bin/env bash
# Starts the MariaDB server that the library talks to (127.0.0.1, port 3307 and extra port 3306),
# with the user and database that its connection strings name, and loads db/schema.sql.
set -e
here=$(cd "$(dirname "$0")" && pwd)
data=${MYSQL5DBCLASS_DATA:-/var/tmp/mysql5dbclass}
sock=$data/mysqld.sock

if ! command -v mariadbd >/dev/null; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y mariadb-server
fi

if [ ! -d "$data/mysql" ]; then
    mkdir -p "$data"
    mariadb-install-db --user=root --datadir="$data" --lower-case-table-names=1 >/dev/null
fi

if ! mariadb-admin --socket="$sock" -uroot ping >/dev/null 2>&1; then
    mariadbd --user=root --datadir="$data" --socket="$sock" --pid-file="$data/mysqld.pid" \
        --bind-address=127.0.0.1 --port=3307 --extra-port=3306 --lower-case-table-names=1 \
        --log-error="$data/error.log" </dev/null >/dev/null 2>&1 &
    for i in $(seq 60); do
        mariadb-admin --socket="$sock" -uroot ping >/dev/null 2>&1 && break
        sleep 1
    done
fi

mariadb --socket="$sock" -uroot <<SQL
CREATE USER IF NOT EXISTS 'POSAdmin'@'localhost' IDENTIFIED BY '<password>';
CREATE DATABASE IF NOT EXISTS promise;
GRANT ALL ON promise.* TO 'POSAdmin'@'localhost';
SQL
mariadb --socket="$sock" -uroot promise < "$here/schema.sql"
echo "MariaDB is up on 127.0.0.1:3307 (and 3306), database promise"
