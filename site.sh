#!/bin/bash
# ./site.sh start|stop|test: installs what is missing, builds and starts the site on 127.0.0.1:8080
# (PostgreSQL with a fresh schema, fastcgi-mono-server4, nginx), stops what it started, or does
# all of that around the tests.
set -e
cd "$(dirname "$0")"
mkdir -p obj

install() {
  local packages="mono-devel mono-fastcgi-server4 nginx-light postgresql-15 chromium"
  dpkg -s $packages >/dev/null 2>&1 || {
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $packages >/dev/null
  }
  [ -f src/App_JScript/jquery-1.9.1.min.js ] || (cd obj && tar xzf "$(npm pack -q jquery@1.9.1)" package/jquery.min.js &&
    cp package/jquery.min.js ../src/App_JScript/jquery-1.9.1.min.js)
  dotnet build src -v q --nologo
}

start() {
  install
  pg_ctlcluster 15 main status >/dev/null || { pg_ctlcluster 15 main start; head -1 /var/run/postgresql/15-main.pid >obj/postgres.pid; }
  su postgres -c "psql -q" <<'SQL'
DROP DATABASE IF EXISTS uap WITH (FORCE);
DROP ROLE IF EXISTS uap;
CREATE ROLE uap LOGIN PASSWORD 'uap';
CREATE DATABASE uap OWNER uap;
SQL
  PGPASSWORD=uap psql -q -h 127.0.0.1 -U uap -d uap -f src/App_Data/schema.sql
  PATH=$PWD/stubs:$PATH MONO_IOMAP=all fastcgi-mono-server4 /applications=/:$PWD/src /socket=tcp:127.0.0.1:9000 >obj/fastcgi.log 2>&1 &
  echo $! >obj/fastcgi.pid
  nginx -p "$PWD" -c nginx.conf
  for i in $(seq 120); do curl -sf -o /dev/null http://127.0.0.1:8080/Module/viewuap.aspx && return; sleep 1; done
  echo "the site did not answer; see obj/fastcgi.log" >&2; return 1
}

stop() {
  for f in obj/nginx.pid obj/fastcgi.pid obj/postgres.pid; do
    [ -f $f ] && { kill "$(cat $f)" 2>/dev/null || true; }; rm -f $f
  done
}

case "$1" in
  start) start ;;
  stop) stop ;;
  test) trap stop EXIT; start; dotnet test tests --nologo ;;
  *) echo "usage: $0 start|stop|test" >&2; exit 2 ;;
esac
