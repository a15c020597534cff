#!/usr/bin/env bash
# Starts or stops the stand-ins of stubs/ for the hosts these machines lack: PostgreSQL (Debian's,
# its data kept in $JALVETEC_STATE) with the SQL Server stand-in in front of it on 127.0.0.1:1433,
# and the payment relay stand-in on 127.0.0.1:11000, building the stand-ins first.
# Usage: stubs/services.sh start|stop
set -u
root=$(cd "$(dirname "$0")/.." && pwd)
state=${JALVETEC_STATE:-/var/tmp/jalvetec-services}
pgport=${JALVETEC_PGPORT:-55432}
pgbin=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)
as_postgres() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }

wait_port() {
  for _ in $(seq 1 150); do
    (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null && return 0
    sleep 0.2
  done
  echo "nothing listens on 127.0.0.1:$1" >&2; return 1
}

start() {
  stop
  dotnet build "$root/stubs/SqlServer/SqlServerStandIn.vbproj" >/dev/null || return 1
  dotnet build "$root/stubs/Relay/RelayStandIn.vbproj" >/dev/null || return 1
  mkdir -p "$state"
  [ "$(id -u)" = 0 ] && chown postgres "$state"
  if [ ! -d "$state/pg" ]; then
    as_postgres "$pgbin/initdb" -D "$state/pg" -U jalvetec --auth=trust -E UTF8 --locale=C >"$state/initdb.log" || return 1
  fi
  as_postgres "$pgbin/pg_ctl" -D "$state/pg" -o "-p $pgport -k /tmp -c listen_addresses=127.0.0.1" -l "$state/pg.log" -w start >/dev/null || return 1
  dotnet "$root/stubs/SqlServer/bin/Debug/net10.0/SqlServerStandIn.dll" "Host=127.0.0.1;Port=$pgport;Username=jalvetec" 1433 BDPdv "$root/src/PdvPos.sql" >"$state/sqlserver.log" 2>&1 &
  echo $! >"$state/sqlserver.pid"
  dotnet "$root/stubs/Relay/bin/Debug/net10.0/RelayStandIn.dll" 11000 >"$state/relay.log" 2>&1 &
  echo $! >"$state/relay.pid"
  wait_port 1433 && wait_port 11000
}

stop() {
  for pidfile in "$state"/*.pid; do
    [ -f "$pidfile" ] && kill "$(cat "$pidfile")" 2>/dev/null && rm -f "$pidfile"
  done
  [ -f "$state/pg/postmaster.pid" ] && as_postgres "$pgbin/pg_ctl" -D "$state/pg" -m fast -w stop >/dev/null
  return 0
}

case "${1:-}" in
  start) start ;;
  stop) stop ;;
  *) echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
