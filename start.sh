#!/usr/bin/env bash
# Starts the forecast module on this machine: MariaDB (own data folder, lower_case_table_names=1)
# with the POS stand-in schema, the build, fastcgi-mono-server4 and nginx on loopback.
set -euo pipefail
ROOT=$(cd "$(dirname "$0")" && pwd)
RUN=$ROOT/.run
DB_PORT=3307 FCGI_PORT=9001 WEB_PORT=8080
mkdir -p "$RUN"
SQL="mariadb --socket=$RUN/mysqld.sock -uroot"

if ! mariadb-admin --socket="$RUN/mysqld.sock" -uroot ping >/dev/null 2>&1; then
    [ -d "$RUN/db/mysql" ] || mariadb-install-db --datadir="$RUN/db" --user=root >"$RUN/install-db.log" 2>&1
    nohup mariadbd --datadir="$RUN/db" --socket="$RUN/mysqld.sock" --port=$DB_PORT --bind-address=127.0.0.1 \
        --lower_case_table_names=1 --user=root --pid-file="$RUN/mysqld.pid" >"$RUN/mysqld.log" 2>&1 &
    for _ in $(seq 60); do mariadb-admin --socket="$RUN/mysqld.sock" -uroot ping >/dev/null 2>&1 && break; sleep 1; done
fi
$SQL -e "CREATE DATABASE IF NOT EXISTS pos CHARACTER SET utf8mb4;
    CREATE USER IF NOT EXISTS 'forecast'@'127.0.0.1' IDENTIFIED BY 'forecast';
    GRANT ALL ON pos.* TO 'forecast'@'127.0.0.1';"
$SQL pos <"$ROOT/stubs/pos_schema.sql"

dotnet build "$ROOT/src/App.vbproj" -nologo -v q

for p in fastcgi nginx; do
    [ -f "$RUN/$p.pid" ] && kill "$(cat "$RUN/$p.pid")" 2>/dev/null || true
done
sleep 1
nohup fastcgi-mono-server4 --applications=/:"$ROOT/src" --socket=tcp:127.0.0.1:$FCGI_PORT >"$RUN/fastcgi.log" 2>&1 &
echo $! >"$RUN/fastcgi.pid"
cat >"$RUN/nginx.conf" <<CONF
daemon on;
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events {}
http {
    access_log off;
    server {
        listen 127.0.0.1:$WEB_PORT;
        root $ROOT/src;
        location / {
            fastcgi_pass 127.0.0.1:$FCGI_PORT;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF
nginx -c "$RUN/nginx.conf"

URL=http://127.0.0.1:$WEB_PORT/Forecast.aspx
for _ in $(seq 120); do curl -sf -o /dev/null "$URL" && break; sleep 1; done
curl -sf -o /dev/null "$URL" || { echo "the page does not answer; see $RUN/fastcgi.log" >&2; exit 1; }
echo "Forecast page: $URL"
