#!/usr/bin/env bash
# Starts MariaDB, which stands in for SQL Server here, on 127.0.0.1 with its own data folder,
# creates the database and its user and loads ZaldaLia/sql/schema.sql. Safe to run again.
# Settings (environment, with defaults): ZALDALIA_DB_PORT 3307, ZALDALIA_DB_NAME zaldalia,
# ZALDALIA_DB_USER zaldalia, ZALDALIA_DB_PASSWORD zaldalia, ZALDALIA_DB_DIR <repo>/.mariadb
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
port=${ZALDALIA_DB_PORT:-3307}
name=${ZALDALIA_DB_NAME:-zaldalia}
user=${ZALDALIA_DB_USER:-zaldalia}
password=${ZALDALIA_DB_PASSWORD:-zaldalia}
dir=${ZALDALIA_DB_DIR:-$root/.mariadb}
sudo=""; [ "$(id -u)" = 0 ] || sudo=sudo

missing=()
command -v mariadbd >/dev/null || missing+=(mariadb-server)
dpkg -s libgdiplus >/dev/null 2>&1 || missing+=(libgdiplus)
if [ ${#missing[@]} -gt 0 ]; then
    $sudo apt-get update -qq
    DEBIAN_FRONTEND=noninteractive $sudo apt-get install -y -qq "${missing[@]}" >/dev/null
fi

mkdir -p "$dir"
sock="$dir/mysqld.sock"
if [ ! -d "$dir/data/mysql" ]; then
    mariadb-install-db --no-defaults --datadir="$dir/data" --user="$(id -un)" \
        --auth-root-authentication-method=socket --skip-test-db >"$dir/install.log"
fi
if ! mariadb-admin --no-defaults --socket="$sock" -uroot ping >/dev/null 2>&1; then
    setsid mariadbd --no-defaults --datadir="$dir/data" --socket="$sock" --port="$port" \
        --bind-address=127.0.0.1 --pid-file="$dir/mysqld.pid" --log-error="$dir/error.log" \
        --user="$(id -un)" --sql-mode='MSSQL,NO_BACKSLASH_ESCAPES' \
        --character-set-server=utf8mb4 --collation-server=utf8mb4_general_ci </dev/null >/dev/null 2>&1 &
    for _ in $(seq 60); do
        mariadb-admin --no-defaults --socket="$sock" -uroot ping >/dev/null 2>&1 && break
        sleep 0.5
    done
fi
mariadb --no-defaults --socket="$sock" -uroot <<SQL
CREATE DATABASE IF NOT EXISTS \`$name\`;
CREATE USER IF NOT EXISTS '$user'@'127.0.0.1' IDENTIFIED BY '$password';
CREATE USER IF NOT EXISTS '$user'@'localhost' IDENTIFIED BY '$password';
GRANT ALL ON \`$name\`.* TO '$user'@'127.0.0.1';
GRANT ALL ON \`$name\`.* TO '$user'@'localhost';
SQL
mariadb --no-defaults --socket="$sock" -uroot "$name" <"$root/ZaldaLia/sql/schema.sql"
echo "MariaDB on 127.0.0.1:$port, database $name"
