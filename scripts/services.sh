#!/usr/bin/env bash
# Brings up what the application's database needs: a PostgreSQL cluster of its own on
# 127.0.0.1:54330 and the SQL Server stand-in (stubs/SqlServer) on 127.0.0.1:14330.
# Either one already listening is left as it is.
set -e
cd "$(dirname "$0")/.."
PGBIN=/usr/lib/postgresql/15/bin
PGDATA=${RENLETEC_PGDATA:-/tmp/renletec-pgdata}
listening() { (exec 3<>/dev/tcp/127.0.0.1/$1) 2>/dev/null; }

if ! listening 54330; then
  if [ ! -f "$PGDATA/PG_VERSION" ]; then
    mkdir -p "$PGDATA" && chown postgres "$PGDATA"
    su postgres -c "$PGBIN/initdb -D '$PGDATA' -A trust -U postgres -E UTF8" >/dev/null
  fi
  su postgres -c "$PGBIN/pg_ctl -D '$PGDATA' -l '$PGDATA/server.log' -w \
    -o '-p 54330 -k /tmp -c listen_addresses=127.0.0.1' start" >/dev/null
fi

if ! listening 14330; then
  dotnet build stubs/SqlServer -c Release -v q -nologo >/dev/null
  SQLSTANDIN_PORT=14330 SQLSTANDIN_PG="Host=127.0.0.1;Port=54330;Username=postgres;Database=postgres" \
    nohup dotnet stubs/SqlServer/bin/Release/net10.0/SqlServer.dll >/tmp/renletec-sqlserver.log 2>&1 &
  for i in $(seq 1 60); do listening 14330 && break; sleep 0.5; done
  listening 14330 || { cat /tmp/renletec-sqlserver.log; exit 1; }
fi
