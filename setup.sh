#!/bin/bash
# Installs Mono, Xvfb, xdotool (tests) and MariaDB from Debian's packages, starts MariaDB on this machine,
# gives root a password, loads src/atualizacoes.sql, and writes servidor_local (this machine)
# and senha_banco (root's password) into Mono's registry. Safe to run twice.
set -e
cd "$(dirname "$0")"

if ! dpkg -s mono-devel xvfb xdotool mariadb-server >/dev/null 2>&1; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y mono-devel xvfb xdotool mariadb-server
fi

if ! mysqladmin ping >/dev/null 2>&1; then
    mkdir -p /run/mysqld && chown mysql: /run/mysqld
    nohup mysqld_safe >/dev/null 2>&1 &
    for i in $(seq 60); do mysqladmin ping >/dev/null 2>&1 && break; sleep 1; done
fi

mysql -uroot -e "ALTER USER root@localhost IDENTIFIED VIA mysql_native_password USING PASSWORD('<db-password>') OR unix_socket;"
mysql -uroot < src/atualizacoes.sql

mkdir -p /etc/mono/registry/LocalMachine/software/automatiza
echo '<values><value name="servidor_local" type="string">127.0.0.1</value><value name="senha_banco" type="string">&lt;db-password&gt;</value></values>' \
    > /etc/mono/registry/LocalMachine/software/automatiza/values.xml
