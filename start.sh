#!/usr/bin/env bash
# Starts the program on 127.0.0.1: builds it, then runs the SQL Server stand-in with fresh sample data,
# fastcgi-mono-server4 with the site and nginx in front, and prints the start page's URL.
# Ctrl-C (or SIGTERM) stops all three. Environment overrides (the tests use them): SITE_DIR, WEB_PORT,
# FCGI_PORT, SQL_PORT (default: the port of web.config's ClientSqlServer), RUN_DIR, NO_BUILD=1.
set -euo pipefail
ROOT=$(cd "$(dirname "$0")" && pwd)
SITE_DIR=${SITE_DIR:-$ROOT/001_part/src}
WEB_PORT=${WEB_PORT:-8080}
FCGI_PORT=${FCGI_PORT:-9000}
SQL_PORT=${SQL_PORT:-$(sed -n 's/.*Data Source=127\.0\.0\.1,\([0-9]*\).*/\1/p' "$SITE_DIR/web.config")}
RUN_DIR=${RUN_DIR:-$(mktemp -d)}

missing=""
for pair in mono:mono-complete fastcgi-mono-server4:mono-fastcgi-server4 nginx:nginx-light; do
    command -v "${pair%%:*}" >/dev/null || missing="$missing ${pair#*:}"
done
if [ -n "$missing" ]; then
    echo "Missing Debian packages:$missing (apt-get install$missing)" >&2
    exit 1
fi

if [ -z "${NO_BUILD:-}" ]; then
    dotnet build -v q -nologo "$ROOT/001_part/src/App.vbproj"
    dotnet build -v q -nologo "$ROOT/stubs/SqlServer/SqlServer.vbproj"
fi

pids=()
cleanup() {
    trap - EXIT INT TERM
    [ ${#pids[@]} -eq 0 ] || kill "${pids[@]}" 2>/dev/null || true
    wait 2>/dev/null || true
}
trap cleanup EXIT
trap 'exit 0' INT TERM

mkdir -p "$RUN_DIR" "$SITE_DIR/output"
chmod a+rx "$RUN_DIR" # nginx's workers (nobody, under root) keep request bodies here
D="$ROOT/db" S="$ROOT/stubs/SqlServer/sample"
dotnet "$ROOT/stubs/SqlServer/bin/SqlServer.dll" "$SQL_PORT" "$RUN_DIR/data" \
    "COMMON=$D/sencom.sql,$D/common.sql,$S/sencom.sql,$S/common.sql" \
    "ELECTOR1=$D/sencom.sql,$D/register.sql,$S/sencom.sql,$S/register1.sql" \
    "ELECTOR2=$D/sencom.sql,$D/register.sql,$S/sencom.sql,$S/register2.sql" > "$RUN_DIR/sql.log" 2>&1 &
pids+=($!)
until grep -qs "listening" "$RUN_DIR/sql.log"; do
    kill -0 "${pids[0]}" 2>/dev/null || { cat "$RUN_DIR/sql.log" >&2; exit 1; }
    sleep 0.2
done

(cd "$SITE_DIR" && exec env MONO_IOMAP=all fastcgi-mono-server4 /applications=/:. \
    /socket=tcp:127.0.0.1:"$FCGI_PORT") > "$RUN_DIR/fastcgi.log" 2>&1 &
pids+=($!)
until (: < /dev/tcp/127.0.0.1/"$FCGI_PORT") 2>/dev/null; do
    kill -0 "${pids[1]}" 2>/dev/null || { cat "$RUN_DIR/fastcgi.log" >&2; exit 1; }
    sleep 0.2
done

cat > "$RUN_DIR/nginx.conf" <<CONF
daemon off;
pid $RUN_DIR/nginx.pid;
error_log $RUN_DIR/nginx.log;
events {}
http {
    access_log off;
    client_body_temp_path $RUN_DIR/body;
    fastcgi_temp_path $RUN_DIR/fastcgi;
    proxy_temp_path $RUN_DIR/proxy;
    uwsgi_temp_path $RUN_DIR/uwsgi;
    scgi_temp_path $RUN_DIR/scgi;
    types { text/css css; application/javascript js; }
    server {
        listen 127.0.0.1:$WEB_PORT;
        root $SITE_DIR;
        absolute_redirect off;
        location = / { return 302 /login.aspx; }
        location ~ \.(css|js)\$ { }
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:$FCGI_PORT;
        }
    }
}
CONF
nginx -p "$RUN_DIR" -c "$RUN_DIR/nginx.conf" &
pids+=($!)
until (: < /dev/tcp/127.0.0.1/"$WEB_PORT") 2>/dev/null; do
    kill -0 "${pids[2]}" 2>/dev/null || { cat "$RUN_DIR/nginx.log" >&2; exit 1; }
    sleep 0.2
done

echo "Started: http://127.0.0.1:$WEB_PORT/login.aspx"
wait -n "${pids[@]}" || true
echo "A service stopped; see $RUN_DIR" >&2
exit 1
