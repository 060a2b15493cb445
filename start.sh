#!/bin/sh
# Starts MariaDB, loads schema.sql, builds src/ and serves the page at http://127.0.0.1:8080/ (logs in *.log).
set -e
cd "$(dirname "$0")"
service mariadb start
mariadb < schema.sql
dotnet build src
pkill -f fastcgi-mono-server4 || true
pkill -f 'nginx -p' || true
sleep 1
nohup fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 > fastcgi.log 2>&1 &
nohup nginx -p "$PWD" -c nginx.conf -e stderr > nginx.log 2>&1 &
for i in $(seq 60); do
    curl -sf -o /dev/null 'http://127.0.0.1:8080/importreceivefromorderdetail.aspx?tablename=import_receivefromorder&batchnumber=&invoiceNumber=' && exit 0
    sleep 1
done
echo "the page did not answer; see fastcgi.log and nginx.log" >&2
exit 1
