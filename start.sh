#!/bin/bash
# The site's start: builds, makes the database from the schema when it is missing, and serves src/
# with fastcgi-mono-server4 behind nginx at http://127.0.0.1:$PORT/rewardstatus.aspx (PORT 8080 by default).
set -e
cd "$(dirname "$0")"
PORT=${PORT:-8080}
RUN=/tmp/rewards-$PORT
dotnet build src/App.vbproj -nologo -v q
[ -f src/App_Data/rewards.sqlite ] || sqlite3 src/App_Data/rewards.sqlite < src/App_Data/schema.sql
mkdir -p $RUN
cat > $RUN/nginx.conf <<CONF
daemon off;
pid $RUN/nginx.pid;
error_log $RUN/error.log;
events {}
http {
  access_log off;
  client_body_temp_path $RUN; proxy_temp_path $RUN; fastcgi_temp_path $RUN; uwsgi_temp_path $RUN; scgi_temp_path $RUN;
  server {
    listen 127.0.0.1:$PORT;
    root $PWD/src;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$((PORT + 1));
    }
  }
}
CONF
fastcgi-mono-server4 /applications=/:$PWD/src /socket=tcp:127.0.0.1:$((PORT + 1)) &
nginx -c $RUN/nginx.conf &
until curl -sf -o /dev/null http://127.0.0.1:$PORT/rewardstatus.aspx; do sleep 1; done
echo "Serving http://127.0.0.1:$PORT/rewardstatus.aspx"
wait
