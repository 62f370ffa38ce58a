#!/usr/bin/env bash
# Starts the reports site: fastcgi-mono-server4 behind nginx, both on 127.0.0.1, until stopped.
# Usage: start.sh [site folder] [port]   (defaults: 002_ministatnetreports/src, 8080; FastCGI
# listens on port + 1)
set -eu
top=$(cd "$(dirname "$0")" && pwd)
site=$(cd "${1:-$top/002_ministatnetreports/src}" && pwd)
port=${2:-8080}
if [ ! -f "$site/bin/ministatnetreports.dll" ]; then
  dotnet build "$top/002_ministatnetreports/src/ministatnetreports.vbproj"
fi
if [ ! -f "$site/App_Data/ministatnet.db" ]; then
  sqlite3 "$site/App_Data/ministatnet.db" < "$site/App_Data/ministatnet.sql"
fi
run=$(mktemp -d)
cat > "$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
  access_log off;
  client_body_temp_path $run;
  fastcgi_temp_path $run;
  proxy_temp_path $run;
  uwsgi_temp_path $run;
  scgi_temp_path $run;
  server {
    listen 127.0.0.1:$port;
    root $site;
    location / {
      fastcgi_pass 127.0.0.1:$((port + 1));
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
trap 'kill $(jobs -p) 2>/dev/null; rm -rf "$run"' EXIT
trap 'exit 0' INT TERM
fastcgi-mono-server4 /applications=/:"$site" /socket=tcp:127.0.0.1:$((port + 1)) > "$run/mono.log" 2>&1 &
nginx -c "$run/nginx.conf" -g 'daemon off;' &
echo "http://127.0.0.1:$port/reports.aspx"
wait
