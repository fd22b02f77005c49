#!/usr/bin/env bash
# Builds the forum and ElsaFen, makes a fresh database and runs the site on 127.0.0.1 under
# fastcgi-mono-server4 behind nginx.
#   ./run.sh start   build, start the host and wait (Ctrl-C stops it)
#   ./run.sh test    build, start the host, run every test project, stop the host
# Ports: IXNETRO_PORT (web, default 8080) and IXNETRO_FCGI_PORT (default 9000).
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD
SITE=$ROOT/002_IxneTro/src
EXAMPLE=$ROOT/001_ElsaFen/example
RUN=$ROOT/run
PORT=${IXNETRO_PORT:-8080}
FCGI_PORT=${IXNETRO_FCGI_PORT:-9000}
export MONO_IOMAP=all

build() {
  dotnet build All.slnx -nologo -v q -clp:ErrorsOnly
}

fresh_db() {
  rm -f "$SITE/App_Data/IxneTro.db"
  sqlite3 "$SITE/App_Data/IxneTro.db" < "$SITE/App_Data/IxneTro.sql"
  rm -rf /tmp/IxneTroMail "$SITE/UpLoadFile" "$EXAMPLE/UpLoadFile"
  mkdir -p /tmp/IxneTroMail "$SITE/UpLoadFile" "$EXAMPLE/UpLoadFile"
}

start_host() {
  mkdir -p "$RUN/tmp"
  cat > "$RUN/nginx.conf" <<CONF
daemon on;
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events {}
http {
  include /etc/nginx/mime.types;
  access_log off;
  client_body_temp_path $RUN/tmp/body;
  fastcgi_temp_path $RUN/tmp/fastcgi;
  proxy_temp_path $RUN/tmp/proxy;
  uwsgi_temp_path $RUN/tmp/uwsgi;
  scgi_temp_path $RUN/tmp/scgi;
  client_max_body_size 20m;
  server {
    listen 127.0.0.1:$PORT;
    root $SITE;
    index default.aspx;
    location ~* \.(gif|jpg|jpeg|png|bmp|css|js|ico|htm|html|swf|txt|zip|rar|mid)\$ { }
    location /ElsaFen/ {
      alias $EXAMPLE/;
      index Default.aspx;
      location ~* \.(gif|jpg|jpeg|png|bmp|txt|zip|rar|mid)\$ { }
      location ~ ^/ElsaFen/(.*)\$ {
        include /etc/nginx/fastcgi_params;
        fastcgi_param SCRIPT_FILENAME $EXAMPLE/\$1;
        fastcgi_param PATH_INFO "";
        fastcgi_pass 127.0.0.1:$FCGI_PORT;
      }
    }
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
    }
  }
}
CONF
  fastcgi-mono-server4 /applications=/:"$SITE",/ElsaFen:"$EXAMPLE" /socket=tcp:127.0.0.1:$FCGI_PORT \
    > "$RUN/fastcgi.log" 2>&1 &
  echo $! > "$RUN/fastcgi.pid"
  nginx -c "$RUN/nginx.conf" -p "$RUN"
  for _ in $(seq 60); do
    curl -s -o /dev/null -w "%{http_code}" "http://127.0.0.1:$PORT/ValviNixLogOut.aspx" | grep -q "^[23]" && return 0
    sleep 1
  done
  echo "the host did not answer" >&2; return 1
}

stop_host() {
  [ -f "$RUN/nginx.pid" ] && kill "$(cat "$RUN/nginx.pid")" 2>/dev/null || true
  [ -f "$RUN/fastcgi.pid" ] && kill "$(cat "$RUN/fastcgi.pid")" 2>/dev/null || true
  rm -f "$RUN/nginx.pid" "$RUN/fastcgi.pid"
}

case "${1:-}" in
  start)
    build; fresh_db; stop_host; start_host
    trap stop_host EXIT INT TERM
    echo "Forum:   http://127.0.0.1:$PORT/  (admin: admin / admin123, admin sign-in name admin, password admin123)"
    echo "ElsaFen: http://127.0.0.1:$PORT/ElsaFen/"
    wait "$(cat "$RUN/fastcgi.pid")" ;;
  test)
    build; fresh_db; stop_host; start_host
    trap stop_host EXIT
    export IXNETRO_URL="http://127.0.0.1:$PORT/" ELSAFEN_URL="http://127.0.0.1:$PORT/ElsaFen/"
    status=0
    for p in 002_IxneTro/tests/IxneTro.Tests.vbproj 001_ElsaFen/tests/ElsaFen.Tests.csproj; do
      [ -f "$p" ] && { dotnet test "$p" -nologo || status=1; }
    done
    exit $status ;;
  build) build ;;
  *) echo "usage: $0 start|test|build" >&2; exit 2 ;;
esac
