#!/usr/bin/env bash
# Starts MariaDB and makes the database "erp" (or $ERP_DB) anew from db/schema.sql, with the user
# erp/erp that the settings of the tests and the example name.
set -euo pipefail
cd "$(dirname "$0")"
db="${ERP_DB:-erp}"
service mariadb start >/dev/null 2>&1 || (mysqld_safe >/dev/null 2>&1 &)
for _ in $(seq 60); do mariadb -e "SELECT 1" >/dev/null 2>&1 && break; sleep 1; done
mariadb <<SQL
DROP DATABASE IF EXISTS $db;
CREATE DATABASE $db CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS 'erp'@'localhost' IDENTIFIED BY 'erp';
CREATE USER IF NOT EXISTS 'erp'@'127.0.0.1' IDENTIFIED BY 'erp';
GRANT ALL ON $db.* TO 'erp'@'localhost';
GRANT ALL ON $db.* TO 'erp'@'127.0.0.1';
SQL
mariadb "$db" < schema.sql
