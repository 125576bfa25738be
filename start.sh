#!/usr/bin/env bash
# Builds the site and the SQL Server stand-in, makes the database from src/DBDemo.sql when it is
# missing, and serves the site on 127.0.0.1:$PORT (8080 unless set) until stopped.
# DBDEMO_DATA: the database file (data/DBDemo.db unless set).
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
port=${PORT:-8080}
data=${DBDEMO_DATA:-$root/data/DBDemo.db}
export PATH="$root/stubs:$PATH"
dotnet build "$root/src" -nologo -v q
dotnet build "$root/stubs/SqlServer" -nologo -v q -o "$root/stubs/SqlServer/bin"
mkdir -p "$(dirname "$data")"
run=$(mktemp -d)
trap 'kill $(jobs -p) 2>/dev/null; wait; rm -rf "$run"' EXIT
trap 'exit 0' INT TERM
dotnet "$root/stubs/SqlServer/bin/SqlServer.dll" "$data" "$root/src/DBDemo.sql" &
fastcgi-mono-server4 /applications=/:"$root/src/" /socket=tcp:127.0.0.1:$((port + 1)) &
cat > "$run/nginx.conf" <<CONF
user root;
pid $run/nginx.pid;
error_log $run/error.log;
events {}
http {
    access_log off;
    client_body_temp_path $run/body;
    fastcgi_temp_path $run/fastcgi;
    client_max_body_size 16m;
    server {
        listen 127.0.0.1:$port;
        root $root/src;
        location / {
            fastcgi_pass 127.0.0.1:$((port + 1));
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param HTTP_HOST \$http_host;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF
nginx -c "$run/nginx.conf" -g 'daemon off;' &
echo "The site: http://localhost:$port/DocumentList.aspx"
wait
