#!/usr/bin/env bash
# Builds every project and runs all tests (the command .ci/run calls).
# Prints the runner's result as the plain line "N passed, N failed"; exits non-zero on a build error or a failed test.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build zentalio.sln -nologo -v q
# The SQL Server stand-in (127.0.0.1,14330, fresh databases) runs while the tests run.
bash stubs/sqlserver.sh start
trap 'bash stubs/sqlserver.sh stop' EXIT
export MONO_IOMAP=all
# The program reads and writes numbers and dates the Polish way (decimal comma), as on its users' machines.
export LANG=pl_PL.UTF-8
pkgs=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
runner="$pkgs/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
res=tests/bin/results.xml
rm -f "$res"
set +e
xvfb-run -a mono "$runner" tests/bin/Debug/net48/zentalio.Tests.dll -parallel none -xml "$res"
set -e
[ -f "$res" ] || { echo "0 passed, 1 failed"; exit 1; }
count() { grep -o "<assembly [^>]*" "$res" | grep -o " $1=\"[0-9]*\"" | grep -o "[0-9]*" | awk '{s+=$1} END {print s+0}'; }
passed=$(count passed)
failed=$(( $(count failed) + $(count errors) ))
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
