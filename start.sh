#!/usr/bin/env bash
# Builds and starts the application: the SQL Server stand-in, fastcgi-mono-server4 with the web
# root mounted at /App, and nginx on 127.0.0.1 in front of it. Ctrl+C (or SIGTERM) stops all three.
# Settings (environment):
#   APP_PORT   nginx port on 127.0.0.1 (8080)           FCGI_PORT  fastcgi port on 127.0.0.1 (9000)
#   DATA_DIR   folder of the database file (./data)     WEB_ROOT   web root (./App)
#   RUN_DIR    nginx config, logs, pid (DATA_DIR/run)   NO_BUILD=1 skips the build
# The stand-in's port is the one in WEB_ROOT/web.config's ClientSqlServer connection string.
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
APP_PORT=${APP_PORT:-8080}
FCGI_PORT=${FCGI_PORT:-9000}
DATA_DIR=$(mkdir -p "${DATA_DIR:-$root/data}" && cd "${DATA_DIR:-$root/data}" && pwd)
WEB_ROOT=$(cd "${WEB_ROOT:-$root/App}" && pwd)
RUN_DIR=${RUN_DIR:-$DATA_DIR/run}
export MONO_IOMAP=all

if [ "${NO_BUILD:-}" != 1 ]; then
  dotnet build "$root/App.slnx" -v q -nologo
fi

sql_port=$(grep -o 'Data Source=127\.0\.0\.1,[0-9]*' "$WEB_ROOT/web.config" | head -1 | cut -d, -f2)
mkdir -p "$RUN_DIR/tmp" "$WEB_ROOT/csv"
pids=()
stop() { trap - EXIT INT TERM; kill "${pids[@]}" 2>/dev/null || true; wait 2>/dev/null || true; }
trap stop EXIT INT TERM

mono "$root/stubs/SqlServer/bin/Debug/net48/SqlServer.exe" --port "$sql_port" --db "$DATA_DIR/app.db" \
  --schema "$root/App/App_Data/schema.sql" > "$RUN_DIR/sqlserver.log" 2>&1 &
pids+=($!)
# The system settings the application loads at each login are saved back into its configuration, which
# under Mono is web.config; with file watching on, each save would restart the application and lose its sessions.
MONO_MANAGED_WATCHER=disabled fastcgi-mono-server4 /applications=/App:"$WEB_ROOT"/ /socket=tcp:127.0.0.1:"$FCGI_PORT" \
  > "$RUN_DIR/fastcgi.log" 2>&1 &
pids+=($!)
cat > "$RUN_DIR/nginx.conf" <<CONF
daemon off;
worker_processes 1;
pid $RUN_DIR/nginx.pid;
error_log $RUN_DIR/nginx-error.log;
events { worker_connections 64; }
http {
  access_log $RUN_DIR/nginx-access.log;
  client_body_temp_path $RUN_DIR/tmp/body;
  fastcgi_temp_path $RUN_DIR/tmp/fastcgi;
  proxy_temp_path $RUN_DIR/tmp/proxy;
  uwsgi_temp_path $RUN_DIR/tmp/uwsgi;
  scgi_temp_path $RUN_DIR/tmp/scgi;
  client_max_body_size 10m;
  server {
    listen 127.0.0.1:$APP_PORT;
    root $WEB_ROOT;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
    }
  }
}
CONF
nginx -c "$RUN_DIR/nginx.conf" &
pids+=($!)

for _ in $(seq 1 100); do
  grep -q listening "$RUN_DIR/sqlserver.log" 2>/dev/null && (: < /dev/tcp/127.0.0.1/"$FCGI_PORT") 2>/dev/null && break
  sleep 0.2
done
echo "Login: http://127.0.0.1:$APP_PORT/App/Login.aspx"
wait -n "${pids[@]}" || true
