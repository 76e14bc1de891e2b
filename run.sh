#!/usr/bin/env bash
# ./run.sh start : installs what is missing, builds and serves the site on
#                  http://127.0.0.1:8080/FAInterface/TallyXMLGenerator.aspx (database "tally")
# ./run.sh test  : the same with the database "tally_test" on port 8081, then runs the tests
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$(pwd)
export DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1

install() {
    local missing=""
    for package in mono-complete mono-fastcgi-server4 nginx-light postgresql; do
        dpkg -s "$package" >/dev/null 2>&1 || missing="$missing $package"
    done
    if [ -n "$missing" ]; then
        apt-get update
        DEBIAN_FRONTEND=noninteractive apt-get install -y $missing
    fi
}

database() {
    if ! service postgresql status >/dev/null 2>&1; then
        service postgresql start
        STARTED_POSTGRES=1
    fi
    local sql="psql -v ON_ERROR_STOP=1 -tAc"
    su postgres -c "$sql \"SELECT 1 FROM pg_roles WHERE rolname = 'tally'\"" | grep -q 1 ||
        su postgres -c "$sql \"CREATE ROLE tally LOGIN PASSWORD 'tally'\""
    su postgres -c "$sql \"SELECT 1 FROM pg_database WHERE datname = '$1'\"" | grep -q 1 ||
        su postgres -c "createdb -O tally $1"
    PGPASSWORD=tally psql -h 127.0.0.1 -U tally -d "$1" -v ON_ERROR_STOP=1 -q -f db/schema.sql
}

build() {
    dotnet build src/App.vbproj
    dotnet build stubs/Login.vbproj
}

# serve SITE PORT RUN: fastcgi-mono-server4 on a socket in RUN, behind nginx on 127.0.0.1:PORT.
serve() {
    local site=$1 port=$2 run=$3
    mkdir -p "$run"
    cat > "$run/nginx.conf" <<CONF
user root;
worker_processes 1;
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events { worker_connections 64; }
http {
    access_log off;
    client_body_temp_path $run/body;
    fastcgi_temp_path $run/fastcgi;
    proxy_temp_path $run/proxy;
    uwsgi_temp_path $run/uwsgi;
    scgi_temp_path $run/scgi;
    server {
        listen 127.0.0.1:$port;
        root $site;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
            fastcgi_pass unix:$run/fastcgi.sock;
        }
    }
}
CONF
    rm -f "$run/fastcgi.sock"
    fastcgi-mono-server4 /applications=/:"$site" /socket=unix:"$run/fastcgi.sock" > "$run/fastcgi.log" 2>&1 &
    echo $! > "$run/fastcgi.pid"
    nginx -c "$run/nginx.conf"
    for _ in $(seq 1 60); do
        [ -S "$run/fastcgi.sock" ] && break
        sleep 1
    done
}

stop() {
    local run=$1
    [ -f "$run/nginx.pid" ] && kill "$(cat "$run/nginx.pid")" 2>/dev/null || true
    [ -f "$run/fastcgi.pid" ] && kill "$(cat "$run/fastcgi.pid")" 2>/dev/null || true
    rm -f "$run/nginx.pid" "$run/fastcgi.pid"
}

case "${1:-}" in
start)
    install
    database tally
    build
    RUN=/tmp/tally-site
    stop "$RUN"
    serve "$ROOT/src" 8080 "$RUN"
    echo "Serving http://127.0.0.1:8080/FAInterface/TallyXMLGenerator.aspx (Ctrl+C stops)"
    trap 'stop "$RUN"' EXIT
    wait
    ;;
test)
    install
    database tally_test
    build
    dotnet build tests/Tests.vbproj
    RUN=/tmp/tally-test
    stop "$RUN"
    rm -rf "$RUN/site"
    mkdir -p "$RUN/site"
    cp -r src/bin src/Web.config "$RUN/site/"
    sed -i 's/Database=tally;/Database=tally_test;/' "$RUN/site/Web.config"
    trap 'stop "$RUN"; [ -z "${STARTED_POSTGRES:-}" ] || service postgresql stop' EXIT
    serve "$RUN/site" 8081 "$RUN"
    # -noshadow: the assemblies load from tests/bin. A CI run once failed every test with
    # "Method has zero rva" on xunit.assert, loaded from the shadow copy Mono had made in /tmp.
    mono "$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/Tests.dll -noshadow
    ;;
*)
    echo "usage: $0 start|test" >&2
    exit 2
    ;;
esac
