#!/usr/bin/env bash
# Builds the controls and serves src/ with fastcgi-mono-server4 behind nginx on 127.0.0.1.
# Usage: bash start.sh [port]   (default 8080). Stops both servers on exit.
set -e
cd "$(dirname "$0")"
port="${1:-8080}"
fport=$((port + 1000))
export MONO_IOMAP=all
if [ ! -f node_modules/jquery/dist/jquery.min.js ]; then npm install --no-audit --no-fund --silent >/dev/null; fi
cp node_modules/jquery/dist/jquery.min.js src/js/jquery.min.js
dotnet build src/App.vbproj -nologo -v q >/dev/null
run="$PWD/.run/$port"; mkdir -p "$run/tmp" src/archivos/temp
cat > "$run/nginx.conf" <<CONF
daemon off;
pid $run/nginx.pid;
error_log $run/error.log;
events { worker_connections 64; }
http {
  access_log off;
  client_body_temp_path $run/tmp; proxy_temp_path $run/tmp; fastcgi_temp_path $run/tmp; uwsgi_temp_path $run/tmp; scgi_temp_path $run/tmp;
  server {
    listen 127.0.0.1:$port;
    root $PWD/src;
    location / {
      fastcgi_pass 127.0.0.1:$fport;
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
    }
  }
}
CONF
fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:$fport /printlog=false >"$run/mono.log" 2>&1 &
mono_pid=$!
nginx -c "$run/nginx.conf" &
nginx_pid=$!
trap 'kill $nginx_pid $mono_pid 2>/dev/null; wait 2>/dev/null' EXIT INT TERM
echo "SAMM en http://127.0.0.1:$port/forms/gen/buscar.aspx"
wait
