#!/bin/bash
# The print preview site on this machine: PostgreSQL, the FTP stand-in, Mono's FastCGI server and
# nginx, all on 127.0.0.1.
#   scripts/site.sh install   installs what is missing (apt-get, npm) and builds
#   scripts/site.sh start     install, then starts the site on http://127.0.0.1:8080/ and stays up
#   scripts/site.sh test      install, start, load the tests' sample data, run the tests, stop
set -euo pipefail
ROOT=$(cd "$(dirname "$0")/.." && pwd)
RUN=/tmp/pf-printpreview
PGPORT=5433
PSQL="psql -h 127.0.0.1 -p $PGPORT -U postgres -v ON_ERROR_STOP=1 -q"
export MONO_IOMAP=all PF_SITE=$ROOT/site

install_all() {
    local missing=""
    for p in mono-devel mono-fastcgi-server4 nginx-light postgresql; do
        dpkg -s $p >/dev/null 2>&1 || missing="$missing $p"
    done
    if [ -n "$missing" ]; then
        apt-get update -qq
        DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $missing >/dev/null
    fi
    (cd "$ROOT/site" && npm install --no-audit --no-fund --silent)
    dotnet build "$ROOT/src/App.vbproj" -nologo -v:q
    dotnet build "$ROOT/stubs/FtpServer/FtpServer.vbproj" -nologo -v:q -o "$RUN/ftp"
}

start_all() {
    PGBIN=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -1)
    mkdir -p "$RUN/nginx" "$ROOT/site/Uploads"
    if [ ! -d "$RUN/pg" ]; then
        install -d -o postgres "$RUN/pg"
        runuser -u postgres -- "$PGBIN/initdb" -D "$RUN/pg" -U postgres -A trust >/dev/null
    fi
    runuser -u postgres -- "$PGBIN/pg_ctl" -D "$RUN/pg" -l "$RUN/pg/server.log" -w -s start \
        -o "-p $PGPORT -c listen_addresses=127.0.0.1 -k $RUN/pg"
    [ "${1:-}" = fresh ] && $PSQL -d postgres -c "DROP DATABASE IF EXISTS emr"
    if [ -z "$($PSQL -d postgres -tAc "SELECT 1 FROM pg_database WHERE datname = 'emr'")" ]; then
        $PSQL -d postgres -c "CREATE DATABASE emr"
        $PSQL -d emr -f "$ROOT/db/schema.sql"
    fi
    dotnet "$RUN/ftp/FtpServer.dll" "$ROOT/site/Uploads" 2121 >"$RUN/ftp.log" 2>&1 &
    fastcgi-mono-server4 /applications=/:"$ROOT/site" /socket=tcp:127.0.0.1:9000 >"$RUN/fastcgi.log" 2>&1 &
    cat >"$RUN/nginx/nginx.conf" <<CONF
daemon off;
pid $RUN/nginx/nginx.pid;
error_log $RUN/nginx/error.log;
events {}
http {
    include /etc/nginx/mime.types;
    access_log off;
    client_body_temp_path $RUN/nginx/body;
    proxy_temp_path $RUN/nginx/proxy;
    fastcgi_temp_path $RUN/nginx/fastcgi;
    uwsgi_temp_path $RUN/nginx/uwsgi;
    scgi_temp_path $RUN/nginx/scgi;
    server {
        listen 127.0.0.1:8080;
        root $ROOT/site;
        location ~ \.(aspx|axd)\$ {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:9000;
        }
    }
}
CONF
    nginx -c "$RUN/nginx/nginx.conf" -p "$RUN/nginx" &
    trap stop_all EXIT
    for _ in $(seq 120); do
        curl -fs -o /dev/null "http://127.0.0.1:8080/PF/PrintPreview.aspx?Page=none" && return 0
        sleep 1
    done
    echo "the site did not answer; see $RUN/fastcgi.log" >&2
    return 1
}

stop_all() {
    kill $(jobs -p) 2>/dev/null || true
    wait 2>/dev/null || true
    runuser -u postgres -- "$PGBIN/pg_ctl" -D "$RUN/pg" -s -m fast stop || true
}

case "${1:-}" in
    install)
        install_all ;;
    start)
        install_all
        start_all
        echo "serving http://127.0.0.1:8080/PF/PrintPreview.aspx (Ctrl-C stops)"
        wait ;;
    test)
        install_all
        start_all fresh
        $PSQL -d emr -f "$ROOT/tests/sample-data.sql"
        dotnet test "$ROOT/tests/PrintPreview.Tests/PrintPreview.Tests.vbproj" -nologo ;;
    *)
        echo "usage: $0 install|start|test" >&2
        exit 2 ;;
esac
