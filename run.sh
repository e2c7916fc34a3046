#!/bin/bash
# Starts, stops and tests the whole site on loopback: PostgreSQL (database from db/), the SQL Server
# stand-in, a local SMTP sink, Mono's FastCGI server and nginx.  Usage: ./run.sh start|stop|test|build
# start keeps an existing database (FRESH=1 ./run.sh start makes it anew); test always starts from a fresh one.
set -e
cd "$(dirname "$0")"
ROOT=$PWD
RUN=$ROOT/run
URL=http://127.0.0.1:8080/Login.aspx
PKGS="mono-fastcgi-server4 mono-devel nginx postgresql postgresql-contrib python3-aiosmtpd curl
      libmono-system-data-linq4.0-cil libmono-system-web4.0-cil libmono-system-web-extensions4.0-cil
      libmono-system-web-services4.0-cil"

install() {
    local missing=""
    for p in $PKGS; do dpkg -s "$p" >/dev/null 2>&1 || missing="$missing $p"; done
    if [ -n "$missing" ]; then
        apt-get update -qq
        DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $missing >/dev/null
    fi
}

build() {
    dotnet build -nologo -v q src/CALRIVEX.vbproj
    dotnet build -nologo -v q stubs/SqlServer/SqlServer.vbproj
}

database() {
    pg_ctlcluster 15 main status >/dev/null 2>&1 || pg_ctlcluster 15 main start
    su postgres -c "psql -qtAc \"SELECT 1 FROM pg_roles WHERE rolname='calrivex'\"" | grep -q 1 ||
        su postgres -c "psql -qc \"CREATE ROLE calrivex LOGIN SUPERUSER PASSWORD 'calrivex'\""
    if [ "$FRESH" != 1 ] && su postgres -c "psql -lqt" | cut -d'|' -f1 | grep -qw calrivex; then return; fi
    su postgres -c "dropdb --if-exists --force calrivex && createdb -O calrivex calrivex"
    for f in db/*.sql; do
        PGOPTIONS="-c client_min_messages=warning" PGPASSWORD=calrivex psql -q -h 127.0.0.1 -U calrivex -d calrivex -v ON_ERROR_STOP=1 -f "$f" >/dev/null
    done
}

started() { [ -f "$RUN/$1.pid" ] && kill -0 "$(cat "$RUN/$1.pid")" 2>/dev/null; }

start() {
    install
    build
    mkdir -p "$RUN/tmp" "$RUN/mail/tmp" "$RUN/mail/new" "$RUN/mail/cur" src/PDF src/Images/Students src/Diamond_Pictures
    database
    started tds || { nohup dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll 14330 >"$RUN/tds.log" 2>&1 & echo $! >"$RUN/tds.pid"; }
    for port in 25 587; do
        started smtp$port || { nohup /usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:$port -c aiosmtpd.handlers.Mailbox "$RUN/mail" \
            >"$RUN/smtp$port.log" 2>&1 & echo $! >"$RUN/smtp$port.pid"; }
    done
    if ! started fastcgi; then
        cd src
        MONO_IOMAP=all PATH="$ROOT/host:$PATH" nohup fastcgi-mono-server4 /applications=/:"$ROOT/src" \
            /socket=tcp:127.0.0.1:9000 >"$RUN/fastcgi.log" 2>&1 &
        echo $! >"$RUN/fastcgi.pid"
        cd "$ROOT"
    fi
    started nginx || nginx -p "$RUN" -c "$ROOT/host/nginx.conf"
    for i in $(seq 1 90); do
        curl -s -o /dev/null -m 60 "$URL" && break
        sleep 1
    done
    echo "CALRIVEX is running at $URL (log in as admin / admin)"
}

stop() {
    [ -f "$RUN/nginx.pid" ] && nginx -p "$RUN" -c "$ROOT/host/nginx.conf" -s stop 2>/dev/null || true
    for n in fastcgi tds smtp25 smtp587; do
        if started $n; then
            kill "$(cat "$RUN/$n.pid")"
            for i in $(seq 1 20); do started $n || break; sleep 0.5; done
        fi
        rm -f "$RUN/$n.pid"
    done
}

case "$1" in
    start) start ;;
    stop) stop ;;
    build) build ;;
    test)
        stop; FRESH=1 start
        status=0
        dotnet test tests/CALRIVEX.Tests.vbproj || status=$?
        stop
        exit $status ;;
    *) echo "usage: $0 start|stop|test|build"; exit 2 ;;
esac
