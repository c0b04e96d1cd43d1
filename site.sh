#!/usr/bin/env bash
# Starts MariaDB with src/schema.sql, builds App.dll into src/bin/ and serves src/ at
# http://127.0.0.1:8080/ (nginx in front of mono-fastcgi-server4 on 127.0.0.1:9000).
# "./site.sh" keeps the site up until Ctrl-C; "./site.sh test" runs the tests against it, then stops it.
set -e
cd "$(dirname "$0")"
run=/tmp/autoprov-site
mkdir -p $run && ln -sfn "$PWD/src" $run/src
service mariadb start > /dev/null
mariadb < src/schema.sql
dotnet build src/App.vbproj -nologo -v q
fastcgi-mono-server4 /applications=/:$run/src /socket=tcp:127.0.0.1:9000 > $run/fastcgi.log 2>&1 &
fastcgi=$!
trap 'kill $fastcgi; nginx -p $run -c "$PWD/nginx.conf" -s stop' EXIT
nginx -p $run -c "$PWD/nginx.conf"
for _ in {1..120}; do curl -sf -o /dev/null http://127.0.0.1:8080/images/ico32_alert.png && break; sleep 1; done
if [ "$1" = test ]; then
    dotnet test tests
else
    echo "Serving http://127.0.0.1:8080/ (Ctrl-C stops it)"
    wait $fastcgi
fi
