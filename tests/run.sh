#!/usr/bin/env bash
# Builds every part in the solution and runs every test: starts MariaDB when it is not running,
# creates a fresh test database from bdFactu's SQL, points the program at it (LANVEDEX_CONEXION),
# builds the solution and runs dotnet test, then telsaNo's tests under Mono.
set -euo pipefail
cd "$(dirname "$0")/.."

DB=${LANVEDEX_TEST_DB:-lanvedex_test}
if ! mysqladmin ping --silent 2>/dev/null; then
  service mariadb start >/dev/null 2>&1 || { mkdir -p /run/mysqld; chown mysql:mysql /run/mysqld; (mysqld_safe >/dev/null 2>&1 &); }
  for _ in $(seq 60); do mysqladmin ping --silent 2>/dev/null && break; sleep 1; done
fi
mysql -uroot <<SQL
DROP DATABASE IF EXISTS $DB;
CREATE DATABASE $DB CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;
CREATE USER IF NOT EXISTS 'lanvedex'@'localhost' IDENTIFIED BY 'lanvedex';
CREATE USER IF NOT EXISTS 'lanvedex'@'127.0.0.1' IDENTIFIED BY 'lanvedex';
GRANT ALL ON *.* TO 'lanvedex'@'localhost';
GRANT ALL ON *.* TO 'lanvedex'@'127.0.0.1';
SQL
for f in bdFactu/sql/*.sql; do
  [ -e "$f" ] && mysql -uroot "$DB" < "$f"
done
export LANVEDEX_CONEXION="Server=127.0.0.1;Port=3306;Database=$DB;User=lanvedex;Password=lanvedex;"

dotnet build lanveDex.slnx
dotnet test lanveDex.slnx --no-build

# telsaNo draws with System.Drawing (GDI+): net48, run under Mono with libgdiplus.
dotnet build tests/telsaNo.Tests/telsaNo.Tests.csproj
nuget_dir=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
mono "$nuget_dir/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/telsaNo.Tests/bin/Debug/net48/telsaNo.Tests.dll
