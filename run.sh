#!/bin/bash
# Sets up this machine and runs the tests (./run.sh test) or the example (./run.sh example).
set -euo pipefail
cd "$(dirname "$0")"

if ! command -v mono >/dev/null || ! command -v mysqld_safe >/dev/null || ! command -v xvfb-run >/dev/null; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y mono-runtime mono-devel libmono-system-windows-forms4.0-cil \
    libmono-system-data4.0-cil libmono-system-drawing4.0-cil libgdiplus xvfb xauth mariadb-server
fi

if ! mysqladmin ping >/dev/null 2>&1; then
  mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
  mysqld_safe --bind-address=127.0.0.1 --port=3306 >/dev/null 2>&1 &
  for i in $(seq 60); do mysqladmin ping >/dev/null 2>&1 && break; sleep 1; done
fi
mysql -e "CREATE DATABASE IF NOT EXISTS backend; CREATE USER IF NOT EXISTS 'backend'@'%' IDENTIFIED BY 'backend';
  GRANT ALL ON backend.* TO 'backend'@'%';"
mysql backend < src/schema.sql

case "${1:-test}" in
  test)
    dotnet build tests -c Release
    cd tests/bin/Release/net48
    xvfb-run -a mono "$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')"/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe DBClass.Tests.dll -parallel none ;;
  example)
    dotnet build example -c Release
    cd example/bin/Release/net48
    mono Example.exe ;;
esac
