#!/usr/bin/env bash
# Starts or stops the SQL Server stand-in (stubs/SqlServer: TDS on 127.0.0.1, databases in SQLite files).
#   bash stubs/sqlserver.sh start [--keep]   build if needed, start in the background on a fresh data
#                                            folder (--keep: keep the databases already there), wait
#                                            until the port answers
#   bash stubs/sqlserver.sh stop
#   bash stubs/sqlserver.sh status
# Settings (environment): STANDIN_SQL_PORT (14330), STANDIN_SQL_DATA (data folder, default
# $TMPDIR/sqlserver-standin), STANDIN_SQL_SCHEMA (default stubs/SqlServer/schema.sql),
# STANDIN_SQL_USER / STANDIN_SQL_PASSWORD (sa / demo), STANDIN_SQL_DEBUG=1 (packet dump in the log).
# The pid file and the log are $TMPDIR/sqlserver-standin-<port>.pid / .log; the stand-in runs from a
# copy of its build output ($TMPDIR/sqlserver-standin-<port>.bin), so a rebuild does not touch it.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
proj=$here/SqlServer/SqlServer.vbproj
out=$here/SqlServer/bin/Debug/net10.0
dll=$out/SqlServer.dll
tmp=${TMPDIR:-/tmp}
port=${STANDIN_SQL_PORT:-14330}
data=${STANDIN_SQL_DATA:-$tmp/sqlserver-standin}
pidf=$tmp/sqlserver-standin-$port.pid
logf=$tmp/sqlserver-standin-$port.log
bin=$tmp/sqlserver-standin-$port.bin
schema=${STANDIN_SQL_SCHEMA:-$here/SqlServer/schema.sql}

running() { [ -f "$pidf" ] && kill -0 "$(cat "$pidf")" 2>/dev/null; }

stop() {
  if running; then
    pid=$(cat "$pidf")
    kill "$pid" 2>/dev/null || true
    for _ in $(seq 50); do kill -0 "$pid" 2>/dev/null || break; sleep 0.1; done
    kill -9 "$pid" 2>/dev/null || true
  fi
  rm -f "$pidf"
  rm -rf "$bin"
}

case "${1:-}" in
  start)
    keep=0
    [ "${2:-}" = "--keep" ] && keep=1
    if running; then
      if [ $keep = 1 ]; then echo "SQL Server stand-in already running on 127.0.0.1,$port"; exit 0; fi
      stop
    fi
    if [ ! -f "$dll" ] || [ -n "$(find "$here/SqlServer" -maxdepth 1 \( -name '*.vb' -o -name '*.vbproj' \) -newer "$dll")" ]; then
      dotnet build "$proj" -nologo -v q >/dev/null || dotnet build "$proj" -nologo -v q
    fi
    if [ $keep = 0 ]; then rm -rf "$data"; fi
    mkdir -p "$data"
    rm -rf "$bin"
    cp -r "$out" "$bin"
    nohup dotnet "$bin/SqlServer.dll" --port "$port" --data "$data" --schema "$schema" >"$logf" 2>&1 </dev/null &
    echo $! >"$pidf"
    for _ in $(seq 300); do
      if ! running; then echo "SQL Server stand-in did not start:"; cat "$logf"; rm -f "$pidf"; exit 1; fi
      if (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; then
        echo "SQL Server stand-in running on 127.0.0.1,$port (data $data, log $logf)"; exit 0
      fi
      sleep 0.1
    done
    echo "SQL Server stand-in did not answer on port $port:"; cat "$logf"; stop; exit 1
    ;;
  stop)
    stop
    ;;
  status)
    if running; then echo "running (pid $(cat "$pidf")) on 127.0.0.1,$port"; else echo "not running"; exit 1; fi
    ;;
  *)
    echo "usage: $0 start [--keep] | stop | status" >&2; exit 2
    ;;
esac
