#!/usr/bin/env bash
# Starts UIActSumWEB on this machine: PostgreSQL (Debian's cluster) with db/ loaded, the SQL Server
# stand-in of stubs/SqlServer, the build, and src/ served by mono-fastcgi-server4 behind nginx.
#   bash run.sh start   starts everything and prints the page's address
#   bash run.sh stop    stops what start started
#   bash run.sh test    starts, runs the tests in tests/, stops
# Ports are settings: WEB_PORT (8080), FCGI_PORT (9000), PG_PORT (5432). The stand-in's port, the
# database and its login are read from the connection string in src/Web.config.
set -euo pipefail
cd "$(dirname "$0")"
WEB_PORT=${WEB_PORT:-8080} FCGI_PORT=${FCGI_PORT:-9000} PG_PORT=${PG_PORT:-5432}
RUN=$PWD/.run
conn=$(grep -o 'Data Source=[^"]*' src/Web.config | tr ';' '\n')
field() { sed -n "s/^$1=//p" <<< "$conn"; }
TDS_PORT=$(field 'Data Source' | cut -d, -f2) DB=$(field 'Initial Catalog') DB_USER=$(field 'User ID') DB_PASSWORD=$(field Password)
PG_VERSION=$(ls /etc/postgresql 2>/dev/null | sort -n | tail -n 1)
URL="http://127.0.0.1:$WEB_PORT/ShowBudget1.aspx?menuid=ACT001&myBgtDep=D01"

stop() {
    [ -f "$RUN/nginx.pid" ] && kill "$(cat "$RUN/nginx.pid")" 2>/dev/null
    for p in fastcgi sqlserver; do [ -f "$RUN/$p.pid" ] && kill "$(cat "$RUN/$p.pid")" 2>/dev/null; rm -f "$RUN/$p.pid"; done
    [ -f "$RUN/pg.started" ] && pg_ctlcluster "$PG_VERSION" main stop && rm -f "$RUN/pg.started"
    return 0
}

start() {
    stop
    mkdir -p "$RUN"
    pg_ctlcluster -o "-p $PG_PORT" "$PG_VERSION" main start > /dev/null 2>&1 && touch "$RUN/pg.started"
    until pg_isready -q -h 127.0.0.1 -p "$PG_PORT"; do sleep 1; done
    local pg="runuser -u postgres -- psql -q -v ON_ERROR_STOP=1 -p $PG_PORT"
    $pg -tAc "SELECT 1 FROM pg_roles WHERE rolname='$DB_USER'" | grep -q 1 ||
        $pg -c "CREATE ROLE $DB_USER LOGIN PASSWORD '$DB_PASSWORD'"
    $pg -c "DROP DATABASE IF EXISTS $DB WITH (FORCE)" -c "CREATE DATABASE $DB OWNER $DB_USER ENCODING 'UTF8' TEMPLATE template0"
    local cy; cy=$(date +%Y)
    sed -e "s/{Y}/$((cy - 1911))/g; s/{Y0}/$((cy - 1912))/g; s/{CY}/$cy/g" db/sample.sql |
        PGPASSWORD=$DB_PASSWORD psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p "$PG_PORT" -U "$DB_USER" -d "$DB" -f db/schema.sql -f -

    dotnet build -nologo -v q stubs/SqlServer/SqlServer.vbproj
    dotnet build -nologo -v q src/UIActSumWEB.vbproj
    TDS_PORT=$TDS_PORT PG_PORT=$PG_PORT nohup dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll > "$RUN/sqlserver.log" 2>&1 &
    echo $! > "$RUN/sqlserver.pid"
    nohup fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:"$FCGI_PORT" > "$RUN/fastcgi.log" 2>&1 &
    echo $! > "$RUN/fastcgi.pid"
    mkdir -p "$RUN/nginx"
    cat > "$RUN/nginx.conf" <<CONF
pid $RUN/nginx.pid;
error_log $RUN/nginx/error.log;
events {}
http {
    access_log off;
    server {
        listen 127.0.0.1:$WEB_PORT;
        root $PWD/src;
        location / {
            include /etc/nginx/fastcgi.conf;
            fastcgi_param PATH_INFO "";
            fastcgi_pass 127.0.0.1:$FCGI_PORT;
        }
    }
}
CONF
    nginx -p "$RUN/nginx" -c "$RUN/nginx.conf" -e "$RUN/nginx/error.log"
    # The first request compiles the markup; wait until the page answers with its figures.
    for _ in $(seq 1 90); do
        curl -fs "$URL" | grep -q 'id="Val_10"' && { echo "UIActSumWEB is at $URL"; return 0; }
        sleep 2
    done
    echo "the page did not answer; see $RUN/*.log" >&2
    return 1
}

case "${1:-start}" in
    start) start ;;
    stop) stop ;;
    test)
        trap stop EXIT
        start
        PAGE_URL="http://127.0.0.1:$WEB_PORT/ShowBudget1.aspx" dotnet test tests/UIActSumWEB.Tests.vbproj -nologo ;;
    *) echo "usage: bash run.sh [start|stop|test]" >&2; exit 2 ;;
esac
