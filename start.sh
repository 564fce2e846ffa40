#!/bin/bash
# Installs what is missing, builds, creates the database when it is absent (RESETDB=1: anew, empty)
# and serves the site on 127.0.0.1:$PORT (8080) through Mono's FastCGI server behind nginx, in the
# foreground until stopped.
set -e
cd "$(dirname "$0")"
ROOT=$PWD
PORT=${PORT:-8080}
PACKAGES="mono-complete mono-fastcgi-server4 nginx sqlite3"
if ! dpkg -s $PACKAGES > /dev/null 2>&1; then
  apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y $PACKAGES
fi
dotnet build src/App.vbproj -nologo -v q
[ "$RESETDB" = 1 ] && rm -f src/App_Data/app.db
[ -f src/App_Data/app.db ] || sqlite3 src/App_Data/app.db < src/App_Data/schema.sql
RUN=${TMPDIR:-/tmp}/site-$PORT
mkdir -p "$RUN"
cat > "$RUN/nginx.conf" <<CONF
daemon off;
pid $RUN/nginx.pid;
error_log stderr;
events {}
http {
  access_log off;
  client_body_temp_path $RUN;
  fastcgi_temp_path $RUN;
  server {
    listen 127.0.0.1:$PORT;
    root $ROOT/src;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_pass 127.0.0.1:$((PORT + 1));
    }
  }
}
CONF
export PATH="$ROOT/stubs:$PATH" MONO_IOMAP=all
fastcgi-mono-server4 --applications=/:"$ROOT/src" --socket=tcp:127.0.0.1:$((PORT + 1)) &
FCGI=$!
trap 'kill $FCGI' EXIT
nginx -c "$RUN/nginx.conf"
