#!/usr/bin/env bash
# Builds the Blood Bank Bulk Sale site and runs it: Mono's fastcgi server behind nginx, with PostgreSQL.
#   ./site.sh start   build, start what is not running, print the sign-in address
#   ./site.sh stop    stop what start started
#   ./site.sh test    build, start, load the schema and its seed afresh, run the tests, stop
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD RUN=$PWD/.run PORT=${PORT:-8080} FCGI_PORT=${FCGI_PORT:-9000}
export PATH="$ROOT/stubs:$PATH"
PSQL="psql -h 127.0.0.1 -U bloodbank -d bloodbank -v ON_ERROR_STOP=1 -q"
export PGPASSWORD=bloodbank

build() {
    npm install --ignore-scripts --no-audit --no-fund --silent
    mkdir -p js jqueryui/js CSS
    cp node_modules/jquery/tmp/jquery.js js/jquery-1.8.3.min.js
    cp node_modules/jquery-datetimepicker/build/jquery.datetimepicker.full.js jqueryui/js/jquery.datetimepicker.js
    cp node_modules/jquery-datetimepicker/jquery.datetimepicker.css CSS/
    dotnet build src/App.vbproj -nologo -v q
}

start() {
    mkdir -p "$RUN"
    read -r ver cluster status <<<"$(pg_lsclusters -h | awk 'NR==1 {print $1, $2, $4}')"
    if [ "$status" != online ]; then pg_ctlcluster "$ver" "$cluster" start; touch "$RUN/postgres.started"; fi
    su postgres -c "psql -q" <<'SQL'
SELECT 'CREATE ROLE bloodbank LOGIN PASSWORD ''bloodbank''' WHERE NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = 'bloodbank')\gexec
SELECT 'CREATE DATABASE bloodbank OWNER bloodbank' WHERE NOT EXISTS (SELECT 1 FROM pg_database WHERE datname = 'bloodbank')\gexec
SQL
    [ "$($PSQL -tAc "SELECT to_regclass('bulk_sale') IS NULL")" = f ] || { $PSQL -f src/BloodBank.sql; SEEDED=1; }
    if [ ! -f "$RUN/fastcgi.pid" ]; then
        fastcgi-mono-server4 /applications=/:"$ROOT"/ /socket=tcp:127.0.0.1:$FCGI_PORT >"$RUN/fastcgi.log" 2>&1 &
        echo $! >"$RUN/fastcgi.pid"
        sed -e "s#@RUN@#$RUN#g" -e "s#@ROOT@#$ROOT#g" -e "s#@PORT@#$PORT#g" -e "s#@FCGI_PORT@#$FCGI_PORT#g" stubs/nginx.conf >"$RUN/nginx.conf"
        nginx -c "$RUN/nginx.conf"
    fi
    for _ in $(seq 60); do curl -fs -o /dev/null "http://127.0.0.1:$PORT/stubs/SignIn.aspx" && break; sleep 2; done
    echo "Sign in at http://127.0.0.1:$PORT/stubs/SignIn.aspx"
}

stop() {
    [ -f "$RUN/nginx.pid" ] && nginx -c "$RUN/nginx.conf" -s stop || true
    [ -f "$RUN/fastcgi.pid" ] && kill "$(cat "$RUN/fastcgi.pid")" 2>/dev/null || true
    rm -f "$RUN/fastcgi.pid"
    if [ -f "$RUN/postgres.started" ]; then pg_ctlcluster $(pg_lsclusters -h | awk 'NR==1 {print $1, $2}') stop; rm "$RUN/postgres.started"; fi
}

case "${1:-}" in
    start) build; start ;;
    stop) stop ;;
    test)
        build
        trap stop EXIT
        start
        [ -n "${SEEDED:-}" ] || $PSQL -f src/BloodBank.sql
        SITE_URL="http://127.0.0.1:$PORT" dotnet test tests/Tests.vbproj -nologo ;;
    *) echo "usage: $0 start|stop|test" >&2; exit 2 ;;
esac
