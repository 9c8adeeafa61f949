#!/bin/bash
# ./run.sh start: the page at http://127.0.0.1:$PORT/StoreRateEditing.aspx; ./run.sh test: the same, then the tests.
set -e
root=$(cd "$(dirname "$0")" && pwd)
port=${PORT:-8080}
fcgi_port=${FCGI_PORT:-9000}
run=$root/.run
db="psql -h 127.0.0.1 -U pharmacystore -d pharmacystore -q -v ON_ERROR_STOP=1"
export PGPASSWORD=pharmacystore

start() {
    mkdir -p "$run/logs"
    pg_lsclusters -h | while read -r version cluster rest; do
        pg_ctlcluster "$version" "$cluster" status >/dev/null || pg_ctlcluster "$version" "$cluster" start
    done
    if [ -z "$(su postgres -c "psql -tAc \"SELECT 1 FROM pg_roles WHERE rolname = 'pharmacystore'\"")" ]; then
        su postgres -c "psql -qc \"CREATE ROLE pharmacystore LOGIN PASSWORD 'pharmacystore'\""
        su postgres -c "createdb -O pharmacystore pharmacystore"
        $db -f "$root/db/schema.sql"
    fi
    dotnet build "$root/src/App.vbproj" -nologo -v q
    cp "$root/stubs/Login.aspx" "$root/src/Login.aspx"
    for pid in "$run"/*.pid; do [ -f "$pid" ] && kill "$(cat "$pid")" 2>/dev/null || true; rm -f "$pid"; done
    sleep 1
    PATH=$root/stubs:$PATH MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$root/src" \
        /socket=tcp:127.0.0.1:$fcgi_port > "$run/logs/fastcgi.log" 2>&1 &
    echo $! > "$run/fastcgi.pid"
    cat > "$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/logs/error.log;
events {}
http {
    access_log off;
    server {
        listen 127.0.0.1:$port;
        root $root/src;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
            fastcgi_pass 127.0.0.1:$fcgi_port;
        }
    }
}
CONF
    nginx -p "$run" -c "$run/nginx.conf"
    for i in $(seq 120); do
        curl -s -o /dev/null "http://127.0.0.1:$port/Login.aspx" && break
        sleep 1
    done
    echo "The page: http://127.0.0.1:$port/StoreRateEditing.aspx (sign in at http://127.0.0.1:$port/Login.aspx)"
}

case "$1" in
    start) start ;;
    test)
        start
        $db -f "$root/tests/data.sql"
        BASE_URL=http://127.0.0.1:$port dotnet test "$root/tests" -nologo
        ;;
    *) echo "usage: $0 start|test"; exit 2 ;;
esac
