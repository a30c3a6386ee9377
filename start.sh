#!/usr/bin/env bash
# Starts the page: MariaDB of its own (unless one answers on 127.0.0.1:3306), the schema, the build,
# fastcgi-mono-server4 and nginx on http://127.0.0.1:8080. Ctrl-C stops what it started.
set -e
cd "$(dirname "$0")"
root=$PWD
run=$root/.run
mkdir -p "$run/nginx"
pids=()
stop() { [ ${#pids[@]} -eq 0 ] || kill "${pids[@]}" 2>/dev/null || true; wait 2>/dev/null || true; }
trap stop EXIT
trap 'exit 0' INT TERM
sql() { mariadb -h127.0.0.1 -P3306 -upos -ppos pos "$@"; }

if ! sql -e 'SELECT 1' >/dev/null 2>&1; then
    admin=(mariadb -uroot)
    if ! mariadb-admin -h127.0.0.1 -P3306 ping >/dev/null 2>&1; then
        [ -d db/mysql ] || mariadb-install-db --user=root --datadir="$root/db" >"$run/install-db.log"
        mariadbd --user=root --datadir="$root/db" --socket="$run/mysql.sock" --port=3306 \
            --bind-address=127.0.0.1 --pid-file="$run/mariadb.pid" >"$run/mariadb.log" 2>&1 &
        pids+=($!)
        for _ in $(seq 60); do mariadb-admin --socket="$run/mysql.sock" ping >/dev/null 2>&1 && break; sleep 1; done
        admin=(mariadb --socket="$run/mysql.sock" -uroot)
    fi
    "${admin[@]}" <<'SQL'
CREATE DATABASE IF NOT EXISTS pos CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS 'pos'@'127.0.0.1' IDENTIFIED BY 'pos';
CREATE USER IF NOT EXISTS 'pos'@'localhost' IDENTIFIED BY 'pos';
GRANT ALL ON pos.* TO 'pos'@'127.0.0.1';
GRANT ALL ON pos.* TO 'pos'@'localhost';
SQL
fi
sql < src/App_Data/schema.sql

dotnet build src/App.vbproj -nologo -v q

MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:9000 >"$run/fastcgi.log" 2>&1 &
pids+=($!)
cat >"$run/nginx.conf" <<CONF
daemon off;
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
    access_log off;
    client_max_body_size 4m;
    client_body_temp_path $run/nginx/body;
    fastcgi_temp_path $run/nginx/fastcgi;
    proxy_temp_path $run/nginx/proxy;
    uwsgi_temp_path $run/nginx/uwsgi;
    scgi_temp_path $run/nginx/scgi;
    server {
        listen 127.0.0.1:8080;
        root $root/src;
        location / {
            fastcgi_pass 127.0.0.1:9000;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF
nginx -c "$run/nginx.conf" &
pids+=($!)
echo "Open http://127.0.0.1:8080/PrintBarcode.aspx?InvenID=1"
wait
