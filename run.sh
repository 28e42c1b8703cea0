#!/usr/bin/env bash
# The payee-batch site.  ./run.sh test   installs what is missing, builds, starts the services,
#                                         runs the tests in tests/ and stops what it started.
#                         ./run.sh start  builds, starts the services and the site, and keeps
#                                         running until stopped (Ctrl+C).
# Services, all on 127.0.0.1: PostgreSQL 15 (55432), the SQL Server stand-in (14330, see
# stubs/SqlServerStandIn/settings.json), fastcgi-mono-server4 (19000) behind nginx (18080).
# Working files (database, logs, server configs) go in .work/, which git ignores.
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD
WORK=$ROOT/.work
PGBIN=/usr/lib/postgresql/15/bin
PG_PORT=55432
FCGI_PORT=19000
WEB_PORT=18080
export MONO_IOMAP=all

install_packages() {
    local missing=()
    for package in mono-complete mono-fastcgi-server4 nginx-light postgresql; do
        dpkg -s "$package" >/dev/null 2>&1 || missing+=("$package")
    done
    if [ ${#missing[@]} -gt 0 ]; then
        apt-get update -qq
        DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${missing[@]}" >/dev/null
    fi
}

build() {
    dotnet build -nologo -v q stubs/SqlServerStandIn/SqlServerStandIn.vbproj
    dotnet build -nologo -v q src/UIActPayeeWeb.vbproj
}

wait_for() {  # wait_for SECONDS COMMAND...: retries COMMAND once a second
    local seconds=$1
    shift
    for _ in $(seq "$seconds"); do
        "$@" >/dev/null 2>&1 && return 0
        sleep 1
    done
    echo "timed out waiting for: $*" >&2
    return 1
}

start_services() {  # start_services [fresh]: fresh drops the database, so the schema loads anew
    mkdir -p "$WORK/pg" "$WORK/nginx"
    chown postgres "$WORK/pg"
    if [ ! -d "$WORK/pg/data" ]; then
        su postgres -c "$PGBIN/initdb -D $WORK/pg/data -A trust -U postgres -E UTF8 --locale=C.UTF-8" >/dev/null
    fi
    su postgres -c "$PGBIN/pg_ctl -D $WORK/pg/data -l $WORK/pg/log -w start -o '-p $PG_PORT -k $WORK/pg -c listen_addresses=127.0.0.1'" >/dev/null
    if [ "${1:-}" = fresh ]; then
        psql -h 127.0.0.1 -p $PG_PORT -U postgres -qc 'DROP DATABASE IF EXISTS actpayee' >/dev/null
    fi

    dotnet stubs/SqlServerStandIn/bin/Debug/net10.0/SqlServerStandIn.dll stubs/SqlServerStandIn/settings.json >"$WORK/standin.log" 2>&1 &
    echo $! >"$WORK/standin.pid"
    wait_for 120 grep -q listening "$WORK/standin.log" || { cat "$WORK/standin.log"; return 1; }

    fastcgi-mono-server4 /applications=/:"$ROOT/src" /socket=tcp:127.0.0.1:$FCGI_PORT >"$WORK/fastcgi.log" 2>&1 &
    echo $! >"$WORK/fastcgi.pid"
    cat >"$WORK/nginx/nginx.conf" <<CONF
pid $WORK/nginx/nginx.pid;
error_log $WORK/nginx/error.log;
events {}
http {
    access_log off;
    client_body_temp_path $WORK/nginx;
    fastcgi_temp_path $WORK/nginx;
    client_max_body_size 20m;
    server {
        listen 127.0.0.1:$WEB_PORT;
        root $ROOT/src;
        location / {
            fastcgi_pass 127.0.0.1:$FCGI_PORT;
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
        }
    }
}
CONF
    nginx -c "$WORK/nginx/nginx.conf" -p "$WORK/nginx"
    # The first request makes Mono compile the site.
    wait_for 180 curl -sf "http://127.0.0.1:$WEB_PORT/SignIn.axd" || { cat "$WORK/fastcgi.log"; return 1; }
}

stop_services() {
    nginx -c "$WORK/nginx/nginx.conf" -p "$WORK/nginx" -s stop 2>/dev/null || true
    for name in fastcgi standin; do
        [ -f "$WORK/$name.pid" ] && kill "$(cat "$WORK/$name.pid")" 2>/dev/null || true
        rm -f "$WORK/$name.pid"
    done
    su postgres -c "$PGBIN/pg_ctl -D $WORK/pg/data -w stop" >/dev/null 2>&1 || true
}

case "${1:-}" in
    test)
        install_packages
        build
        trap stop_services EXIT
        stop_services
        start_services fresh
        ACTPAYEE_URL="http://127.0.0.1:$WEB_PORT/" dotnet test tests/ActPayeeTests.vbproj -nologo
        ;;
    start)
        install_packages
        build
        trap stop_services EXIT
        stop_services
        start_services
        echo "Open http://127.0.0.1:$WEB_PORT/FrmActPayee.aspx (Ctrl+C stops)"
        while true; do sleep 3600; done
        ;;
    *)
        echo "usage: $0 test|start" >&2
        exit 2
        ;;
esac
