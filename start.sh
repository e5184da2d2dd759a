#!/usr/bin/env bash
# Installs what is missing, starts MariaDB, loads db/ into a new database, builds and serves the site
# with fastcgi-mono-server4 behind nginx on http://127.0.0.1:8080/ (sign-in stand-in from stubs/).
# RESET_DB=1 drops the database first, so that it is loaded anew from db/.
set -euo pipefail
cd "$(dirname "$0")"
top=$(pwd)
if ! command -v fastcgi-mono-server4 >/dev/null || ! command -v nginx >/dev/null || ! command -v mariadbd >/dev/null || ! command -v mcs >/dev/null || ! command -v curl >/dev/null; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y mono-devel mono-fastcgi-server4 nginx-light mariadb-server curl
fi
service mariadb start >/dev/null
if [ "${RESET_DB:-0}" = 1 ]; then mysql -e "DROP DATABASE IF EXISTS inventory"; fi
if ! mysql -e "USE inventory" 2>/dev/null; then
  mysql -e "CREATE DATABASE inventory CHARACTER SET utf8mb4; CREATE USER IF NOT EXISTS 'inventory'@'localhost' IDENTIFIED BY 'inventory'; GRANT ALL ON inventory.* TO 'inventory'@'localhost';"
  mysql --default-character-set=utf8mb4 inventory < db/schema.sql
  mysql --default-character-set=utf8mb4 inventory < db/data.sql
fi
dotnet build src/App.vbproj -nologo -v q
cp stubs/logout.aspx src/logout.aspx
pkill -f fastcgi-mono-server4 || true
while pgrep -f fastcgi-mono-server4 >/dev/null; do sleep 1; done
MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$top/src" /socket=tcp:127.0.0.1:9000 > /tmp/fastcgi-mono.log 2>&1 &
cat > /etc/nginx/sites-enabled/default <<NGINX
server {
    listen 127.0.0.1:8080;
    root $top/src;
    index TransferOutDocument.aspx;
    location / {
        fastcgi_pass 127.0.0.1:9000;
        include /etc/nginx/fastcgi_params;
        fastcgi_param PATH_INFO "";
        fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
}
NGINX
nginx -s reload 2>/dev/null || nginx
for i in $(seq 1 60); do
  curl -sf -o /dev/null http://127.0.0.1:8080/logout.aspx && break
  sleep 2
done
echo "serving http://127.0.0.1:8080/"
