#!/usr/bin/env bash
# Stand-in for the Oracle database, which can't be had here: installs Debian's mariadb-server when
# it is missing, starts it on this machine in sql_mode ORACLE, and makes the database baihn and its
# user baihn (password baihn) anew with the schema src/BAIHN.sql loaded.
set -euo pipefail
cd "$(dirname "$0")/.."
if [ ! -x /usr/sbin/mariadbd ]; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mariadb-server >/dev/null
fi
service mariadb start >/dev/null
mysql <<'SQL'
SET GLOBAL sql_mode = 'ORACLE,STRICT_ALL_TABLES';
DROP DATABASE IF EXISTS baihn;
CREATE DATABASE baihn;
CREATE USER IF NOT EXISTS 'baihn'@'localhost' IDENTIFIED BY 'baihn';
GRANT ALL ON baihn.* TO 'baihn'@'localhost';
SQL
mysql baihn < src/BAIHN.sql
