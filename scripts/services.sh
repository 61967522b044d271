#!/bin/bash
# Starts the local services the program and the tests use, all on loopback:
# prosody (XMPP, config in stubs/prosody) and MariaDB with the ODBC data source "ElmeTroODBC".
set -e
cd "$(dirname "$0")/.."
bash stubs/prosody/start.sh
if ! mysqladmin ping >/dev/null 2>&1; then
  mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld 2>/dev/null || true
  (mysqld_safe --bind-address=127.0.0.1 >/dev/null 2>&1 &)
  for i in $(seq 60); do mysqladmin ping >/dev/null 2>&1 && break; sleep 1; done
fi
mysql -e "CREATE DATABASE IF NOT EXISTS elmetro;
  CREATE USER IF NOT EXISTS 'elmetro'@'localhost' IDENTIFIED BY 'elmetro';
  CREATE USER IF NOT EXISTS 'elmetro'@'127.0.0.1' IDENTIFIED BY 'elmetro';
  GRANT ALL ON elmetro.* TO 'elmetro'@'localhost'; GRANT ALL ON elmetro.* TO 'elmetro'@'127.0.0.1';
  CREATE TABLE IF NOT EXISTS elmetro.orders (id INT AUTO_INCREMENT PRIMARY KEY, party VARCHAR(100), item VARCHAR(100), qty INT);"
grep -q '^\[ElmeTroODBC\]' /etc/odbc.ini 2>/dev/null || cat >> /etc/odbc.ini <<'INI'
[ElmeTroODBC]
Driver=MariaDB Unicode
Server=127.0.0.1
Port=3306
Database=elmetro
INI
