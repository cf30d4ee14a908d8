#!/bin/sh
# Starts the site on 127.0.0.1:$PORT (8080): MariaDB, creating the database and loading the schema
# where missing; the build; fastcgi-mono-server4 and nginx. "./start.sh stop" stops the last two.
set -e
cd "$(dirname "$0")"
RUN="$PWD/.run"
PORT="${PORT:-8080}"
for p in nginx fastcgi; do
  if [ -f "$RUN/$p.pid" ]; then kill "$(cat "$RUN/$p.pid")" 2>/dev/null || true; rm -f "$RUN/$p.pid"; fi
done
[ "$1" = stop ] && exit 0
mkdir -p "$RUN"

mysqladmin ping >/dev/null 2>&1 || service mariadb start >/dev/null
if ! mysql -e "USE pharmacy" 2>/dev/null; then
  mysql -e "CREATE DATABASE pharmacy"
  mysql pharmacy < src/App_Data/schema.sql
fi
for host in localhost 127.0.0.1; do
  mysql -e "CREATE USER IF NOT EXISTS 'pharmacy'@'$host' IDENTIFIED BY 'pharmacy'; GRANT ALL ON pharmacy.* TO 'pharmacy'@'$host'"
done

dotnet build src/App.vbproj -nologo -v q

fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 > "$RUN/fastcgi.log" 2>&1 &
echo $! > "$RUN/fastcgi.pid"
cat > "$RUN/nginx.conf" <<CONF
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events { worker_connections 64; }
http {
  access_log off;
  client_body_temp_path $RUN/body;
  fastcgi_temp_path $RUN/fastcgi;
  proxy_temp_path $RUN/proxy;
  server {
    listen 127.0.0.1:$PORT;
    root $PWD/src;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_pass 127.0.0.1:9000;
    }
  }
}
CONF
nginx -c "$RUN/nginx.conf" -p "$RUN"

URL="http://127.0.0.1:$PORT/PharmacyStore/PharmacyStoreAjaxRequest.aspx"
for i in $(seq 60); do
  curl -s -m 30 "$URL" | grep -q "Session Expired." && break
  sleep 1
done
echo "$URL"
