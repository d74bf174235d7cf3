#!/bin/bash
# Starts this machine's MariaDB (Debian's mariadb-server) and loads the two databases the tests
# read: erp (erp.sql) and portal (portal.sql), both open to user agente, password agente.
# Run as root, with or without systemd; running it again reloads both schemas.
set -e
cd "$(dirname "$0")"

if ! mariadb-admin ping >/dev/null 2>&1; then
    [ -d /var/lib/mysql/mysql ] || mariadb-install-db --user=mysql >/dev/null
    install -d -o mysql -g mysql /run/mysqld
    service mariadb start >/dev/null 2>&1 || (nohup mysqld_safe >/dev/null 2>&1 &)
    for i in $(seq 60); do
        mariadb-admin ping >/dev/null 2>&1 && break
        sleep 1
    done
fi
mariadb-admin ping >/dev/null

mariadb <<'SQL'
create database if not exists erp character set utf8mb4;
create database if not exists portal character set utf8mb4;
create user if not exists 'agente'@'localhost' identified by 'agente';
create user if not exists 'agente'@'127.0.0.1' identified by 'agente';
grant all on erp.* to 'agente'@'localhost', 'agente'@'127.0.0.1';
grant all on portal.* to 'agente'@'localhost', 'agente'@'127.0.0.1';
SQL
mariadb --default-character-set=utf8mb4 erp < erp.sql
mariadb --default-character-set=utf8mb4 portal < portal.sql
