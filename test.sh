#!/usr/bin/env bash
# Builds everything and runs all tests: the BA-7N stand-in library, MariaDB for the DataImport "oper" tests,
# then every project of All.sln under Xvfb (net48 test projects run under Mono).
set -euo pipefail
cd "$(dirname "$0")"
sh stubs/Ba7nUsb/build.sh
if ! mysqladmin --silent ping > /dev/null 2>&1; then
  mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
  (mysqld_safe --user=mysql --bind-address=127.0.0.1 --port=3306 > /dev/null 2>&1 &)
  for i in $(seq 60); do mysqladmin --silent ping > /dev/null 2>&1 && break; sleep 1; done
fi
mysql -e "CREATE USER IF NOT EXISTS 'zh'@'127.0.0.1' IDENTIFIED BY 'zh'; GRANT ALL ON *.* TO 'zh'@'127.0.0.1'"
export MONO_IOMAP=all
log=$(mktemp)
set +e
xvfb-run -a dotnet test All.sln "$@" 2>&1 | tee "$log"
rc=${PIPESTATUS[0]}
set -e
# One closing line over all test assemblies.
sed -nE 's/.* - Failed: *([0-9]+), Passed: *([0-9]+), Skipped: *([0-9]+).*/\1 \2 \3/p' "$log" |
  awk '{f+=$1; p+=$2; s+=$3} END {printf "%d passed, %d failed, %d skipped\n", p, f, s}'
rm -f "$log"
exit $rc
