#!/usr/bin/env bash
# Builds the web application, loads the database and serves it with fastcgi-mono-server4 behind
# nginx at http://127.0.0.1:8080/WebForm1.aspx until stopped with Ctrl-C.
set -e
cd "$(dirname "$0")"
dotnet build 002_Fennoren/src/Fennoren.csproj
bash 002_Fennoren/db/load.sh
run=$(mktemp -d)
cat > "$run/nginx.conf" <<CONF
daemon off;
pid $run/nginx.pid;
error_log $run/error.log;
events {}
http {
    access_log off;
    server {
        listen 127.0.0.1:8080;
        root $PWD/002_Fennoren/src;
        location / {
            fastcgi_pass 127.0.0.1:9009;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF
fastcgi-mono-server4 /applications=/:$PWD/002_Fennoren/src/ /socket=tcp:127.0.0.1:9009 &
trap 'kill $!' EXIT
nginx -c "$run/nginx.conf"
