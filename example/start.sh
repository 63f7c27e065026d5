#!/usr/bin/env bash
# Builds the example site, lays it out in a temporary folder and serves it in ASP.NET under Mono
# (fastcgi-mono-server4 behind nginx) on 127.0.0.1. PORT sets the port (default 8080) and
# FASTCGI_PORT the port between nginx and Mono (default 9000). Ctrl+C stops both.
set -euo pipefail
port="${PORT:-8080}"
fastcgi_port="${FASTCGI_PORT:-9000}"
here="$(cd "$(dirname "$0")" && pwd)"
site="$(mktemp -d)"
chmod 755 "$site"
dotnet build "$here/Example.vbproj" -nologo -v quiet -clp:ErrorsOnly -o "$site/bin"
cp "$here/Default.aspx" "$here/menu.xml" "$site/"
mv "$site/bin/Scripts" "$site/bin/BelleviaPanelStyles.css" "$site/"
mkdir -p "$site/nginx"
cat > "$site/nginx/nginx.conf" <<CONF
daemon off;
pid $site/nginx/nginx.pid;
error_log $site/nginx/error.log;
events {}
http {
  access_log off;
  client_body_temp_path $site/nginx/body;
  fastcgi_temp_path $site/nginx/fastcgi;
  proxy_temp_path $site/nginx/proxy;
  uwsgi_temp_path $site/nginx/uwsgi;
  scgi_temp_path $site/nginx/scgi;
  server {
    listen 127.0.0.1:$port;
    root $site;
    index Default.aspx;
    location / {
      fastcgi_pass 127.0.0.1:$fastcgi_port;
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
    }
  }
}
CONF
fastcgi-mono-server4 /applications=/:"$site/" /socket=tcp:127.0.0.1:"$fastcgi_port" > "$site/fastcgi.log" 2>&1 &
mono_pid=$!
nginx -c "$site/nginx/nginx.conf" &
nginx_pid=$!
trap 'kill "$mono_pid" "$nginx_pid" 2>/dev/null; rm -rf "$site"' EXIT
trap 'exit 0' INT TERM
echo "The example runs at http://127.0.0.1:$port/Default.aspx - press Ctrl+C to stop it."
wait
