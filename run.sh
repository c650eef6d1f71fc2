#!/bin/bash
# Builds WindowsApplication1, installing what is missing, with MariaDB and the databases it needs.
#   bash run.sh test    creates the test databases and runs the tests under Xvfb
#   bash run.sh start   creates the program's databases where missing and starts the program
set -e
cd "$(dirname "$0")"
need=""
command -v mono >/dev/null || need="$need mono-complete"
[ -x /usr/sbin/mariadbd ] || need="$need mariadb-server"
command -v xvfb-run >/dev/null || need="$need xvfb xauth"
if [ -n "$need" ]; then
  apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y $need
fi
mysqladmin ping >/dev/null 2>&1 || service mariadb start
[ "$1" = test ] && suffix=_test || suffix=
for db in gstmaster$suffix gstyear$suffix; do
  mysql -e "CREATE DATABASE IF NOT EXISTS $db"
  mysql $db < src/schema.sql
done
mysql -e "CREATE USER IF NOT EXISTS gst@localhost IDENTIFIED BY 'gst'; GRANT ALL ON \`gst%\`.* TO gst@localhost"
if [ "$1" = test ]; then
  dotnet build tests/Tests.vbproj
  packages=$(dotnet nuget locals global-packages --list | sed 's/^[^/]*//')
  xvfb-run -a mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/Debug/net48/Tests.dll
else
  dotnet build src/WindowsApplication1.vbproj
  exec mono src/bin/Debug/net48/WindowsApplication1.exe
fi
