#!/usr/bin/env bash
# Builds the site and serves it on 127.0.0.1:$PORT (default 8080) until stopped: the SQL Server
# stand-in on the port that src/data/sqlconnection.txt names, with its database in $DB (default
# menu.db), fastcgi-mono-server4 on $PORT+1 and nginx on $PORT.
set -eu
DB=$(realpath "${DB:-$(dirname "$0")/menu.db}")
cd "$(dirname "$0")"
PORT=${PORT:-8080}
dotnet build src/dynamicmenu.vbproj -nologo -v q
dotnet build stubs/SqlServer/SqlServer.vbproj -nologo -v q
run=$(mktemp -d)
trap 'kill $(jobs -p) 2>/dev/null; rm -rf "$run"' EXIT
trap 'exit 0' INT TERM

dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll "$(grep -o '127.0.0.1,[0-9]*' src/data/sqlconnection.txt | cut -d, -f2)" "$DB" src/data/menu.sql &
MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:$((PORT + 1)) &
cat > "$run/nginx.conf" <<EOF
daemon off;
pid $run/nginx.pid;
events {}
http {
    access_log off;
    client_body_temp_path $run;
    server {
        listen 127.0.0.1:$PORT;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME $PWD/src\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:$((PORT + 1));
        }
    }
}
EOF
nginx -e stderr -p "$run" -c "$run/nginx.conf" &
for page in english.aspx arabic.aspx menuadmin.aspx; do echo "http://127.0.0.1:$PORT/$page"; done
wait
