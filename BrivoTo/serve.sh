#!/usr/bin/env bash
# Serves the BrivoTo web service (src/AutoHighmark.asmx) on 127.0.0.1:PORT (default 8080): Mono's ASP.NET
# host fastcgi-mono-server4 (Debian mono-fastcgi-server4) behind nginx. Build first:
#   dotnet build BrivoTo/src/BrivoTo.vbproj
# (xsp4, the stand-alone host, does not start on Debian's Mono 6.8.) Stops both servers on TERM or Ctrl-C.
set -eu
port=${1:-8080}
fcgi=$((port + 1))
site=$(cd "$(dirname "$0")/src" && pwd)
run=$(mktemp -d)
cat > "$run/nginx.conf" <<CONF
daemon off;
pid $run/nginx.pid;
error_log $run/error.log;
events {}
http {
  access_log off;
  client_body_temp_path $run; fastcgi_temp_path $run; proxy_temp_path $run; uwsgi_temp_path $run; scgi_temp_path $run;
  server {
    listen 127.0.0.1:$port;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$fcgi;
    }
  }
}
CONF
MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$site" /socket=tcp:127.0.0.1:$fcgi &
host=$!
nginx -c "$run/nginx.conf" &
web=$!
trap 'kill $web $host 2>/dev/null; wait; rm -rf "$run"' EXIT INT TERM
echo "BrivoTo: http://127.0.0.1:$port/AutoHighmark.asmx"
wait
