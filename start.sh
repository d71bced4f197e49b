#!/usr/bin/env bash
# Builds the site, makes its database from App_Data/Schema.sql if it is missing, and serves it on
# 127.0.0.1:$PORT (8080) under fastcgi-mono-server4 behind nginx, in the foreground until Ctrl-C.
# WEB_ROOT serves another copy of the web root (src/ by default); FCGI_PORT is the port between the two.
set -eu
top=$(cd "$(dirname "$0")" && pwd)
port=${PORT:-8080}
fcgi_port=${FCGI_PORT:-$((port + 1000))}
root=$(cd "${WEB_ROOT:-$top/src}" && pwd)
run=$top/.run/$port

dotnet build "$top/src/App.vbproj" -nologo -v q
[ -f "$root/App_Data/Vitals.db" ] || sqlite3 "$root/App_Data/Vitals.db" < "$root/App_Data/Schema.sql"

mkdir -p "$run/logs" "$run/tmp/body" "$run/tmp/fastcgi"
cat > "$run/nginx.conf" <<EOF
user $(id -un) $(id -gn);
worker_processes 1;
pid $run/nginx.pid;
error_log $run/logs/error.log;
events { worker_connections 64; }
http {
    access_log off;
    client_body_temp_path $run/tmp/body;
    fastcgi_temp_path $run/tmp/fastcgi;
    server {
        listen 127.0.0.1:$port;
        root $root;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:$fcgi_port;
        }
    }
}
EOF

fastcgi-mono-server4 /applications=/:"$root" /socket=tcp:127.0.0.1:$fcgi_port > "$run/logs/fastcgi.log" 2>&1 &
fastcgi=$!
trap 'kill $fastcgi 2>/dev/null' EXIT
echo "Serving http://127.0.0.1:$port/ (Ctrl-C stops)"
nginx -p "$run" -e "$run/logs/error.log" -c "$run/nginx.conf" -g 'daemon off;'
