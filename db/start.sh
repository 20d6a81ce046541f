#!/bin/bash
# Starts the local MariaDB (sql_mode=ORACLE, stand-in of the Oracle server) and makes database SK0302.
# Usage: db/start.sh [--reset]   (--reset drops the database and reloads schema.sql and sample.sql)
set -e
cd "$(dirname "$0")"
SQL="mariadb -uroot --default-character-set=utf8mb4"
if ! mariadb-admin -uroot ping >/dev/null 2>&1; then
  mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
  [ -d /var/lib/mysql/mysql ] || mariadb-install-db --user=mysql --datadir=/var/lib/mysql >/dev/null 2>&1
  setsid mysqld_safe --user=mysql --sql-mode=ORACLE --character-set-server=utf8mb4 \
    --collation-server=utf8mb4_general_ci --bind-address=127.0.0.1 </dev/null >/dev/null 2>&1 &
  for i in $(seq 60); do mariadb-admin -uroot ping >/dev/null 2>&1 && break; sleep 1; done
  mariadb-admin -uroot ping >/dev/null 2>&1 || { echo "start.sh: MariaDB did not start" >&2; exit 1; }
fi
$SQL -e "SET GLOBAL sql_mode='ORACLE'"
[ "$1" = "--reset" ] && $SQL -e "DROP DATABASE IF EXISTS SK0302"
$SQL -e "CREATE DATABASE IF NOT EXISTS SK0302 CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;
CREATE USER IF NOT EXISTS 'sk0302'@'localhost' IDENTIFIED BY 'sk0302';
CREATE USER IF NOT EXISTS 'sk0302'@'127.0.0.1' IDENTIFIED BY 'sk0302';
GRANT ALL ON SK0302.* TO 'sk0302'@'localhost';
GRANT ALL ON SK0302.* TO 'sk0302'@'127.0.0.1';"
if [ "$($SQL -N -e "SELECT COUNT(*) FROM information_schema.TABLES WHERE TABLE_SCHEMA='SK0302'")" = 0 ]; then
  { echo "SET SESSION sql_mode='ORACLE';"; cat schema.sql sample.sql; } | $SQL SK0302
fi
