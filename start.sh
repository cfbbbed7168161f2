#!/usr/bin/env bash
# Starts the whole system on 127.0.0.1: MariaDB with the project's schema, the SQL Server stand-in, the services
# host and the web site (nginx + fastcgi-mono-server4), installing what a new machine lacks.
# `bash start.sh db` starts only MariaDB and the stand-in; `bash start.sh site` these and the web sites (test.sh).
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
# the running programs' config folder, its paths pointed at this checkout
[ -d run/config ] || { cp -r config run/config; sed -i "s|/work/main/|$PWD/|g" run/config/Component.config; }

# MariaDB: a new database gets the schema (db/schema.sql) and the seeded admin, an existing one the schema's
# procedures again (the script keeps tables and rows); the tests use se_test
up 3306 || { service mariadb start >/dev/null; wait_port 3306; }
mariadb -e "CREATE USER IF NOT EXISTS 'se'@'localhost' IDENTIFIED BY 'se'; CREATE USER IF NOT EXISTS 'se'@'127.0.0.1' IDENTIFIED BY 'se';
  GRANT ALL ON *.* TO 'se'@'localhost'; GRANT ALL ON *.* TO 'se'@'127.0.0.1';"
for db in searchengine se_test; do
  mariadb -e "use $db" 2>/dev/null || mariadb -e "CREATE DATABASE $db CHARACTER SET utf8mb4"
  mariadb $db < db/schema.sql
done

# The SQL Server stand-in (stubs/SqlServer) on 127.0.0.1:14330
if ! up 14330; then
  dotnet build stubs/SqlServer -nologo -v q -o run/sqlserver >/dev/null
  setsid nohup dotnet run/sqlserver/SqlServer.dll > run/log/sqlserver.log 2>&1 < /dev/null &
  wait_port 14330
fi
[ "$1" = db ] && exit 0

dotnet build SearchEngine.slnx -nologo -v q >/dev/null

# The web site: fastcgi-mono-server4 (from site/, whose web.config names ../run/config/) behind nginx on 127.0.0.1:8080
mkdir -p run/nginx-site && ln -sfn ../out site/bin
if ! up 9080; then
  cd site; setsid nohup fastcgi-mono-server4 /applications=/:"$PWD" /socket=tcp:127.0.0.1:9080 > ../run/log/fastcgi-mono.log 2>&1 < /dev/null & cd ..
  wait_port 9080
else touch site/web.config   # a running site reloads the new build
fi
up 8080 || nginx -p "$PWD/" -c conf/nginx-site.conf
# the small local site the spider crawls in tries and tests (tests/site) on 127.0.0.1:8081
up 8081 || nginx -p "$PWD/tests/site/" -c nginx.conf
[ "$1" = site ] && exit 0

# The services host (spider, analysis, index, auto-match); stop it with: kill $(cat run/services.pid)
if ! [ -f run/services.pid ] || ! kill -0 $(cat run/services.pid) 2>/dev/null; then
  cd out; setsid nohup mono ServicesHost.exe > ../run/log/services.log 2>&1 < /dev/null & echo $! > ../run/services.pid; cd ..
fi
echo "Search:        http://127.0.0.1:8080/Default.aspx"
echo "Admin console: http://127.0.0.1:8080/SearchEngineAdmin/AdminLog.aspx"
