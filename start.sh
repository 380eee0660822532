#!/bin/bash
# Builds the site and serves it at http://127.0.0.1:$PORT/Obsalia/User/Step3.aspx until stopped:
# fastcgi-mono-server4 on 127.0.0.1:$PORT+1 behind nginx on 127.0.0.1:$PORT (PORT defaults to 8080),
# and aiosmtpd on 127.0.0.1:2525 (web.config) keeping the site's mails in /tmp/obsalia/Mail/new.
set -e
cd "$(dirname "$0")"
PORT=${PORT:-8080}
RUN=/tmp/obsalia
dotnet build src/App.vbproj -nologo -v q
[ -f src/App_Data/Obsalia.db ] || cat src/App_Data/schema.sql src/App_Data/seed.sql | sqlite3 src/App_Data/Obsalia.db
mkdir -p $RUN/Uploads $RUN/Mail/cur $RUN/Mail/new $RUN/Mail/tmp $RUN/nginx/body $RUN/nginx/fastcgi
chmod 777 $RUN/nginx/body $RUN/nginx/fastcgi
cat > $RUN/nginx/nginx.conf <<EOF
daemon off;
pid $RUN/nginx/nginx.pid;
error_log $RUN/nginx/error.log;
events {}
http {
  access_log off;
  client_max_body_size 7m;
  client_body_temp_path $RUN/nginx/body;
  fastcgi_temp_path $RUN/nginx/fastcgi;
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
EOF
trap 'kill $(jobs -p) 2>/dev/null' EXIT
MONO_IOMAP=all fastcgi-mono-server4 /applications=/:$PWD/src /socket=tcp:127.0.0.1:$((PORT + 1)) &
nginx -c $RUN/nginx/nginx.conf &
/usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:2525 -c aiosmtpd.handlers.Mailbox $RUN/Mail &
wait -n
