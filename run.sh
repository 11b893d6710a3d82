#!/usr/bin/env bash
# ./run.sh start : builds the site, starts MariaDB (schema loaded on first start), fastcgi-mono-server4
#                  and nginx, all on 127.0.0.1, and prints the page's URL and the sign-in user.
# ./run.sh test  : start, then every test.
# ./run.sh stop  : stops them.
# Database files and logs are kept in .run/.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
state=$here/.run
SITE_PORT=8080
FCGI_PORT=9000
DB_PORT=$(grep -o 'Port=[0-9]*' "$here/src/Web.config" | cut -d= -f2)
export SITE_URL=http://127.0.0.1:$SITE_PORT

stop() {
  for p in nginx mono mariadb; do
    [ -f "$state/$p.pid" ] && kill "$(cat "$state/$p.pid")" 2>/dev/null || true
    rm -f "$state/$p.pid"
  done
  sleep 1
}

wait_for() {
  for _ in $(seq 1 120); do "$@" >/dev/null 2>&1 && return 0; sleep 1; done
  echo "did not start: $*" >&2; return 1
}

start() {
  stop
  mkdir -p "$state/nginx"
  dotnet build "$here/src/App.vbproj" -nologo -v q
  local fresh=0
  if [ ! -d "$state/db/mysql" ]; then
    mariadb-install-db --datadir="$state/db" --user=root >"$state/mariadb-install.log"
    fresh=1
  fi
  mariadbd --datadir="$state/db" --user=root --bind-address=127.0.0.1 --port="$DB_PORT" \
    --socket="$state/mariadb.sock" --pid-file="$state/mariadb.pid" >"$state/mariadb.log" 2>&1 &
  wait_for mariadb-admin --socket="$state/mariadb.sock" ping
  if [ $fresh = 1 ]; then
    mariadb --socket="$state/mariadb.sock" -e "CREATE DATABASE pos CHARACTER SET utf8mb4; CREATE USER 'pos'@'127.0.0.1' IDENTIFIED BY 'pos'; GRANT ALL ON pos.* TO 'pos'@'127.0.0.1';"
    mariadb --socket="$state/mariadb.sock" pos <"$here/src/App_Data/schema.sql"
  fi
  MONO_IOMAP=all PATH="$here/stubs:$PATH" fastcgi-mono-server4 /applications=/:"$here/src" \
    /socket=tcp:127.0.0.1:$FCGI_PORT >"$state/mono.log" 2>&1 &
  echo $! >"$state/mono.pid"
  cat >"$state/nginx.conf" <<CONF
pid $state/nginx.pid;
error_log $state/nginx/error.log;
events {}
http {
  access_log off;
  client_body_temp_path $state/nginx/body;
  fastcgi_temp_path $state/nginx/fastcgi;
  proxy_temp_path $state/nginx/proxy;
  uwsgi_temp_path $state/nginx/uwsgi;
  scgi_temp_path $state/nginx/scgi;
  server {
    listen 127.0.0.1:$SITE_PORT;
    root $here/src;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
    }
  }
}
CONF
  nginx -p "$state/nginx" -c "$state/nginx.conf"
  wait_for curl -sf "$SITE_URL/login.aspx"
  echo "Site: $SITE_URL/Inventory/PackingManagement.aspx?LangID=1&StaffID=1&StaffRoleID=1&DocumentTypeID=3&RequestDocumentTypeID=17&InvenID=1"
  echo "Sign in as admin, password admin"
}

case "${1:-}" in
  start) start ;;
  stop) stop ;;
  test) start; dotnet test "$here/tests/Tests.vbproj" ;;
  *) echo "usage: $0 start|test|stop" >&2; exit 2 ;;
esac
