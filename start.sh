#!/usr/bin/env bash
# Starts the program zentalio.exe on the stand-ins, as a user starts it:
#   bash start.sh [program arguments, e.g. /ZK]
# Builds the program when it is missing or older than its sources, starts the SQL Server stand-in
# (127.0.0.1,14330, sa/demo) keeping its databases between starts, points the licence server and
# the update manifest settings at their stand-in files, and runs the program under Mono on the X
# display in DISPLAY (without one: xvfb-run -a bash start.sh).
# Settings (environment): STANDIN_SQL_PORT (14330), STANDIN_SQL_DATA (the stand-in's databases,
# default ~/.local/share/zentalio/sqlserver). The stand-in keeps running after the program ends;
# stop it with: bash stubs/sqlserver.sh stop
set -euo pipefail
cd "$(dirname "$0")"
here=$(pwd)

if [ -z "${DISPLAY:-}" ]; then
  echo "No X display (DISPLAY is not set). Run the program under a virtual one: xvfb-run -a bash start.sh $*" >&2
  exit 1
fi

exe=zentalio/src/bin/Debug/net48/zentalio.exe
if [ ! -f "$exe" ] || [ -n "$(find zentalio/src fenrerex stubs/InsERT -path '*/bin' -prune -o -path '*/obj' -prune -o \( -name '*.vb' -o -name '*.cs' -o -name '*.resx' -o -name '*proj' \) -newer "$exe" -print | head -1)" ]; then
  dotnet build zentalio/src/zentalio.vbproj -nologo -v q
fi

export STANDIN_SQL_DATA=${STANDIN_SQL_DATA:-${XDG_DATA_HOME:-$HOME/.local/share}/zentalio/sqlserver}
bash stubs/sqlserver.sh start --keep

export MONO_IOMAP=all
# The program reads and writes numbers and dates the Polish way (decimal comma), as on its users' machines.
export LANG=pl_PL.UTF-8
locale -a 2>/dev/null | grep -qi '^pl_PL.utf8$' || echo "The locale pl_PL.UTF-8 is missing (Mono then writes text as ASCII): sudo locale-gen pl_PL.UTF-8" >&2
export RALSAZA_UPDATE_MANIFEST=${RALSAZA_UPDATE_MANIFEST-$here/stubs/update/ZENTALIO.xml}
export RALSAZA_LICENSE_SERVER=$here/stubs/license/license_server.xml
exec mono --debug "$exe" "$@"
