#!/usr/bin/env bash
# Starts MariaDB if it is not running and creates the given databases and the user autoprov/autoprov
# (ALL on every database named autoprov...). Idempotent. Usage: scripts/db.sh DB [DB...]
set -euo pipefail

if ! mysqladmin ping --silent >/dev/null 2>&1; then
    service mariadb start >/dev/null || service mysql start >/dev/null
    for _ in $(seq 1 30); do
        mysqladmin ping --silent >/dev/null 2>&1 && break
        sleep 1
    done
fi

sql="CREATE USER IF NOT EXISTS 'autoprov'@'localhost' IDENTIFIED BY 'autoprov';
CREATE USER IF NOT EXISTS 'autoprov'@'127.0.0.1' IDENTIFIED BY 'autoprov';
GRANT ALL ON \`autoprov%\`.* TO 'autoprov'@'localhost';
GRANT ALL ON \`autoprov%\`.* TO 'autoprov'@'127.0.0.1';"
for db in "$@"; do
    sql="$sql
CREATE DATABASE IF NOT EXISTS \`$db\`;
GRANT ALL ON \`$db\`.* TO 'autoprov'@'localhost';
GRANT ALL ON \`$db\`.* TO 'autoprov'@'127.0.0.1';"
done
mysql -uroot <<<"$sql"
