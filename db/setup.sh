#!/usr/bin/env bash
# Sets up the local MariaDB that stands in for SQL Server: installs it and its ODBC driver ("MariaDB
# Unicode") when missing, starts it on 127.0.0.1:3306, creates the user lordaren and loads the
# scripts of this folder. Safe to run twice.
set -euo pipefail
cd "$(dirname "$0")"
missing=""
[ -x /usr/sbin/mariadbd ] || missing="mariadb-server"
odbcinst -q -d -n "MariaDB Unicode" >/dev/null 2>&1 || missing="$missing unixodbc odbc-mariadb"
if [ -n "$missing" ]; then
  export DEBIAN_FRONTEND=noninteractive
  apt-get update -qq
  apt-get install -y -qq $missing >/dev/null
fi
if ! mariadb-admin ping >/dev/null 2>&1; then
  mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
  [ -d /var/lib/mysql/mysql ] || mariadb-install-db --user=mysql --datadir=/var/lib/mysql >/dev/null
  setsid /usr/sbin/mariadbd --user=mysql --bind-address=127.0.0.1 --port=3306 >/tmp/mariadb.log 2>&1 < /dev/null &
  for _ in $(seq 60); do mariadb-admin ping >/dev/null 2>&1 && break; sleep 1; done
fi
mariadb -e "CREATE USER IF NOT EXISTS 'lordaren'@'127.0.0.1' IDENTIFIED BY 'lordaren';
            CREATE USER IF NOT EXISTS 'lordaren'@'localhost' IDENTIFIED BY 'lordaren';
            GRANT ALL PRIVILEGES ON *.* TO 'lordaren'@'127.0.0.1';
            GRANT ALL PRIVILEGES ON *.* TO 'lordaren'@'localhost';"
for script in [0-9]*.sql; do
  mariadb < "$script"
done
