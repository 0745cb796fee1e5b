#!/bin/bash
# ./site.sh install | start | stop | test: see README.md.
set -e
cd "$(dirname "$0")"
ROOT=$PWD RUN=${RUN_DIR:-/tmp/tv-radiology-mapping} PG_PORT=54329 FCGI_PORT=9329 WEB_PORT=8329
export PATH="$ROOT/stubs:$PATH" SITE_URL="http://127.0.0.1:$WEB_PORT"

install() {
    dpkg -s mono-complete mono-fastcgi-server4 nginx-light postgresql >/dev/null 2>&1 || {
        apt-get update -q
        DEBIAN_FRONTEND=noninteractive apt-get install -y -q mono-complete mono-fastcgi-server4 nginx-light postgresql
    }
    (cd src && npm install --no-audit --no-fund)
    dotnet build src/App.vbproj
}

# Runs one of PostgreSQL's programs as its user postgres.
pg() {
    runuser -u postgres -- "$(ls -d /usr/lib/postgresql/*/bin | tail -1)/$1" "${@:2}"
}

stop() {
    [ -f "$RUN/nginx.pid" ] && kill "$(cat "$RUN/nginx.pid")" 2>/dev/null || true
    pkill -f "socket=tcp:127.0.0.1:$FCGI_PORT" || true
    [ -f "$RUN/pg/postmaster.pid" ] && pg pg_ctl -D "$RUN/pg" -m fast stop || true
}

start() {
    stop
    mkdir -p "$RUN/nginx" && chown postgres "$RUN"
    if [ ! -d "$RUN/pg" ]; then
        pg initdb -D "$RUN/pg" -A trust -U postgres >/dev/null
        NEW_DB=1
    fi
    pg pg_ctl -D "$RUN/pg" -l "$RUN/pg.log" -w start \
        -o "-p $PG_PORT -c listen_addresses=127.0.0.1 -k $RUN"
    if [ -n "$NEW_DB" ]; then
        pg createdb -h 127.0.0.1 -p $PG_PORT -U postgres tvdisplay
        psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p $PG_PORT -U postgres -d tvdisplay -f src/App_Data/schema.sql
    fi
    ln -sf ../stubs/TVLogin.aspx src/TVLogin.aspx
    nohup fastcgi-mono-server4 /applications=/:"$ROOT/src/" /socket=tcp:127.0.0.1:$FCGI_PORT >"$RUN/mono.log" 2>&1 &
    cat >"$RUN/nginx.conf" <<CONF
user root;
pid $RUN/nginx.pid;
error_log $RUN/nginx.log;
events {}
http {
    include /etc/nginx/mime.types;
    access_log off;
    client_body_temp_path $RUN/nginx;
    fastcgi_temp_path $RUN/nginx;
    server {
        listen 127.0.0.1:$WEB_PORT;
        root $ROOT/src;
        location /node_modules/ {}
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:$FCGI_PORT;
        }
    }
}
CONF
    nginx -c "$RUN/nginx.conf"
    for i in $(seq 60); do
        curl -sf -o /dev/null "$SITE_URL/TVLogin.aspx" && break || sleep 2
    done
    echo "$SITE_URL/TVRadiologyEquipmentMapping.aspx"
}

case "$1" in
    install | start | stop) "$1" ;;
    test)
        install
        stop && rm -rf "$RUN/pg"
        start
        trap stop EXIT
        dotnet test tests
        ;;
    *) echo "usage: $0 install|start|stop|test" >&2; exit 2 ;;
esac
