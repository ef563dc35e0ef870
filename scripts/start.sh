#!/usr/bin/env bash
# Starts RenleTec: PostgreSQL and the SQL Server stand-in (services.sh), deploys src/Database on an
# empty RenleTec database through the stand-in, builds src/ and serves it on
# http://127.0.0.1:${PORT:-8080}/ (Debian's fastcgi-mono-server4 behind nginx: Debian's xsp4
# can't start on Mono 6.8, its Server class names a TLS type Mono.Security no longer has).
set -e
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
# scripts/tools/vbnc compiles pages whose directive names VB
export PATH="$PWD/scripts/tools:$PATH"
scripts/services.sh
dotnet build src/RenleTec.vbproj -v q -nologo >/dev/null
dotnet build scripts/Deploy -v q -nologo >/dev/null
mono scripts/Deploy/bin/Debug/net48/Deploy.exe \
  "Data Source=127.0.0.1,14330;Initial Catalog=RenleTec;User ID=sa;Password=RenleTec;Encrypt=false;Pooling=false" src/Database
# the exports write to the C:\ the code names: under MONO_IOMAP=all that is the folder C: of the
# server's working folder (this one)
mkdir -p C:
fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 >/tmp/renletec-fastcgi.log 2>&1 &
sed -e "s#ROOT#$PWD/src#" -e "s#PORT#${PORT:-8080}#" scripts/nginx.conf >/tmp/renletec-nginx.conf
echo "RenleTec on http://127.0.0.1:${PORT:-8080}/Example.aspx"
exec nginx -c /tmp/renletec-nginx.conf
