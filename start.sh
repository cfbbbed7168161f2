#!/usr/bin/env bash
# Starts the whole system on 127.0.0.1: MariaDB with the project's schema, the SQL Server stand-in, the services
# host and the web site (nginx + fastcgi-mono-server4), installing what a new machine lacks.
# `bash start.sh db` starts only MariaDB and the stand-in (test.sh uses it).
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all DEBIAN_FRONTEND=noninteractive
up() { (echo > /dev/tcp/127.0.0.1/$1) 2>/dev/null; }
wait_port() { for i in $(seq 60); do up $1 && return 0; sleep 1; done; echo "port $1 did not open"; return 1; }
pkgs=""
command -v mono >/dev/null || pkgs="$pkgs mono-complete"
command -v mariadbd >/dev/null || pkgs="$pkgs mariadb-server"
if [ "$1" != db ]; then
  command -v nginx >/dev/null || pkgs="$pkgs nginx-light"
  command -v fastcgi-mono-server4 >/dev/null || pkgs="$pkgs mono-fastcgi-server4"
fi
[ -z "$pkgs" ] || { apt-get update -qq && apt-get install -y -qq $pkgs >/dev/null; }
mkdir -p run/log run/download run/index run/photo
[ -d run/config ] || cp -r config run/config

# MariaDB: a new database gets the schema (db/schema.sql) and the seeded admin; the tests use se_test
up 3306 || { service mariadb start >/dev/null; wait_port 3306; }
mariadb -e "CREATE USER IF NOT EXISTS 'se'@'localhost' IDENTIFIED BY 'se'; CREATE USER IF NOT EXISTS 'se'@'127.0.0.1' IDENTIFIED BY 'se';
  GRANT ALL ON *.* TO 'se'@'localhost'; GRANT ALL ON *.* TO 'se'@'127.0.0.1';"
for db in searchengine se_test; do
  mariadb -e "use $db" 2>/dev/null || { mariadb -e "CREATE DATABASE $db CHARACTER SET utf8mb4"; mariadb $db < db/schema.sql; }
done

# The SQL Server stand-in (stubs/SqlServer) on 127.0.0.1:14330
if ! up 14330; then
  dotnet build stubs/SqlServer -nologo -v q -o run/sqlserver >/dev/null
  setsid nohup dotnet run/sqlserver/SqlServer.dll > run/log/sqlserver.log 2>&1 < /dev/null &
  wait_port 14330
fi
[ "$1" = db ] && exit 0
