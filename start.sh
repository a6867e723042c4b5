#!/usr/bin/env bash
# Starts the site on http://127.0.0.1:$PORT/ (8080): PostgreSQL with the role, database, schema and sample data
# when missing, the build, fastcgi-mono-server4 (with stubs/vbnc on its PATH) and nginx in front of it.
# Run it again to restart the site; its logs are in .run/.
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
run=$root/.run
PORT=${PORT:-8080}
FCGI_PORT=${FCGI_PORT:-9000}
mkdir -p "$run/tmp"

pg_version=$(pg_lsclusters -h | awk 'NR == 1 { print $1 }')
pg_ctlcluster "$pg_version" main start 2>/dev/null || true
as_postgres() { su postgres -c "psql -v ON_ERROR_STOP=1 -tAc \"$1\""; }
[ -n "$(as_postgres "SELECT 1 FROM pg_roles WHERE rolname = 'cas'")" ] || as_postgres "CREATE ROLE cas LOGIN PASSWORD 'cas'"
[ -n "$(as_postgres "SELECT 1 FROM pg_database WHERE datname = 'cas'")" ] || as_postgres "CREATE DATABASE cas OWNER cas"
export PGPASSWORD=cas
cas_psql() { psql -h 127.0.0.1 -U cas -d cas -v ON_ERROR_STOP=1 -q "$@"; }
[ "$(cas_psql -tAc "SELECT to_regclass('eq_block') IS NOT NULL")" = t ] || cas_psql -f "$root/db/schema.sql" -f "$root/db/sample.sql"

dotnet build "$root/src/App.vbproj" -nologo -v quiet
cp "$root/stubs/SignIn.aspx" "$root/src/SignIn.aspx"

for name in nginx fastcgi; do
    [ -f "$run/$name.pid" ] && kill "$(cat "$run/$name.pid")" 2>/dev/null || true
done
sleep 1
PATH="$root/stubs:$PATH" nohup fastcgi-mono-server4 /applications=/:"$root/src/" /socket=tcp:127.0.0.1:$FCGI_PORT \
    >"$run/fastcgi.log" 2>&1 &
echo $! >"$run/fastcgi.pid"
cat >"$run/nginx.conf" <<CONF
daemon off;
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
    access_log $run/nginx-access.log;
    client_body_temp_path $run/tmp;
    fastcgi_temp_path $run/tmp;
    proxy_temp_path $run/tmp;
    uwsgi_temp_path $run/tmp;
    scgi_temp_path $run/tmp;
    server {
        listen 127.0.0.1:$PORT;
        root $root/src;
        location / {
            fastcgi_pass 127.0.0.1:$FCGI_PORT;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF
nohup nginx -c "$run/nginx.conf" -p "$run" >"$run/nginx.log" 2>&1 &

for _ in $(seq 120); do
    curl -sf -o /dev/null "http://127.0.0.1:$PORT/Radiology/ErrorForm.aspx?Message=Started" && break
    sleep 1
done
curl -sf -o /dev/null "http://127.0.0.1:$PORT/Radiology/ErrorForm.aspx?Message=Started"
echo "The site is on http://127.0.0.1:$PORT/"
