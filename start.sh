#!/usr/bin/env bash
# Installs what is missing, starts MariaDB with the pos database, builds the site and serves it with
# fastcgi-mono-server4 behind nginx on http://127.0.0.1:8080/LinkOtherSystem_LinkBuzzeBeeComputerSetting.aspx
# "./start.sh stop" stops the site and MariaDB.
set -e
cd "$(dirname "$0")"
pkill -f fastcgi-mono-server4 || true
nginx -c /tmp/backend-nginx.conf -s stop 2>/dev/null || true
if [ "$1" = stop ]; then service mariadb stop; exit; fi
if ! (command -v fastcgi-mono-server4 && command -v mcs && command -v nginx && command -v mariadbd) >/dev/null; then
  apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y mono-fastcgi-server4 mono-devel nginx-light mariadb-server
fi
service mariadb start </dev/null >/tmp/backend-mariadb.log 2>&1
mariadb -e "CREATE DATABASE IF NOT EXISTS pos; CREATE USER IF NOT EXISTS 'pos'@'%' IDENTIFIED BY 'pos'; GRANT ALL ON pos.* TO 'pos'@'%'"
mariadb pos < db/schema.sql
dotnet build src/App.vbproj
nohup fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 </dev/null >/tmp/backend-fastcgi.log 2>&1 &
cat > /tmp/backend-nginx.conf <<CONF
pid /tmp/backend-nginx.pid;
events {}
http {
  server {
    listen 127.0.0.1:8080;
    root $PWD/src;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:9000;
    }
  }
}
CONF
nginx -c /tmp/backend-nginx.conf </dev/null >/tmp/backend-nginx.log 2>&1
for i in $(seq 60); do
  curl -sf -o /dev/null http://127.0.0.1:8080/LinkOtherSystem_LinkBuzzeBeeComputerSetting.aspx && exit 0
  sleep 2
done
echo "the site did not start; see /tmp/backend-fastcgi.log" >&2; exit 1
