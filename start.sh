#!/usr/bin/env bash
# Starts the purchase order site: MariaDB (schema and initial data on first start), the build,
# fastcgi-mono-server4 behind nginx on 127.0.0.1. PORT (default 8080) is the site's port.
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
port=${PORT:-8080}
fcgi_port=${FASTCGI_PORT:-9000}
run=/tmp/purchase-order-site

service mariadb start >/dev/null
if ! mysql -e "USE pos" 2>/dev/null; then
  mysql -e "CREATE DATABASE pos CHARACTER SET utf8mb4;
    CREATE USER IF NOT EXISTS 'pos'@'localhost' IDENTIFIED BY 'pos'; CREATE USER IF NOT EXISTS 'pos'@'127.0.0.1' IDENTIFIED BY 'pos';
    GRANT ALL ON *.* TO 'pos'@'localhost'; GRANT ALL ON *.* TO 'pos'@'127.0.0.1';"
  mysql pos < "$root/src/App_Data/schema.sql"
  mysql pos < "$root/src/App_Data/data.sql"
fi

dotnet build "$root/stubs/SignIn.vbproj" -nologo -v q >/dev/null

mkdir -p "$run"
pkill -f "fastcgi-mono-server4.*$fcgi_port" || true
[ -f "$run/nginx.pid" ] && kill "$(cat "$run/nginx.pid")" 2>/dev/null || true
sleep 1
MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:$fcgi_port > "$run/fastcgi.log" 2>&1 &
cat > "$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
  access_log off;
  client_body_temp_path $run;
  fastcgi_temp_path $run;
  server {
    listen 127.0.0.1:$port;
    root $root/src;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$fcgi_port;
    }
  }
}
CONF
nginx -c "$run/nginx.conf"
for _ in $(seq 60); do
  [ "$(curl -s -o /dev/null -w "%{http_code}" "http://127.0.0.1:$port/logout.aspx")" = 200 ] && break
  sleep 2
done
echo "Sign in at http://127.0.0.1:$port/logout.aspx (staff code admin, password admin)"
