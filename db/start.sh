#!/usr/bin/env bash
# Starts the local MariaDB (SQL Server's stand-in here), installing it when missing, and
# (re)creates the database, its user and the schema: db/schema.sql, then db/seed.sql.
# Extra SQL files given as arguments are loaded after them.
set -euo pipefail
extra=(); for f in "$@"; do extra+=("$(realpath "$f")"); done
cd "$(dirname "$0")"
if [ ! -x /usr/sbin/mariadbd ]; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mariadb-server >/dev/null
fi
if ! mariadb-admin ping >/dev/null 2>&1; then
    mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
    (mariadbd-safe >/dev/null 2>&1 &)
    for _ in $(seq 60); do mariadb-admin ping >/dev/null 2>&1 && break; sleep 1; done
fi
mariadb <<'SQL'
DROP DATABASE IF EXISTS welnono;
CREATE DATABASE welnono CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS 'welnono'@'localhost' IDENTIFIED BY 'welnono';
CREATE USER IF NOT EXISTS 'welnono'@'127.0.0.1' IDENTIFIED BY 'welnono';
GRANT ALL ON welnono.* TO 'welnono'@'localhost';
GRANT ALL ON welnono.* TO 'welnono'@'127.0.0.1';
SQL
for f in schema.sql seed.sql "${extra[@]}"; do mariadb welnono < "$f"; done
echo "MariaDB ready: database welnono"
