#!/usr/bin/env bash
# Builds the site and serves it on http://127.0.0.1:$PORT/ (default 8080): fastcgi-mono-server4 runs
# the ASP.NET site in src/, behind nginx. Stays in the foreground; stopping it stops both.
set -e
cd "$(dirname "$0")"
PORT=${PORT:-8080}
dotnet build src/App.vbproj -nologo -v q
site=$PWD/src
run=$site/obj/site-$PORT
mkdir -p "$run"
cat > "$run/nginx.conf" <<CONF
daemon off;
pid $run/nginx.pid;
error_log stderr;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:$PORT;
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
(umask 0; exec fastcgi-mono-server4 /applications=/:"$site" /socket=unix:"$run/fastcgi.sock") &
server=$!
nginx -e stderr -p "$run" -c "$run/nginx.conf" &
web=$!
trap 'kill $server $web 2>/dev/null; wait' EXIT
trap 'exit 0' INT TERM
wait -n
