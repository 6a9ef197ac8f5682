# Starts and stops the services of the program (sourced by test.sh and start.sh).
source "$(dirname "${BASH_SOURCE[0]}")/settings.sh"

start_mail() {
  mkdir -p "$RUN_DIR"; [ -d "$MAIL_DIR/new" ] || rm -rf "$MAIL_DIR"
  /usr/bin/python3 -m aiosmtpd -n -l "127.0.0.1:$SMTP_PORT" -c aiosmtpd.handlers.Mailbox "$MAIL_DIR" \
    >"$RUN_DIR/mail.log" 2>&1 &
  echo $! >"$RUN_DIR/mail.pid"
  wait_port "$SMTP_PORT"
}

PG_BIN=/usr/lib/postgresql/15/bin
as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
psql_pg() { psql -h 127.0.0.1 -p "$PG_PORT" -U postgres -v ON_ERROR_STOP=1 -q "$@"; }

# PostgreSQL on $PG_PORT with a cluster in $PG_DIR (log: $PG_DIR.log); a new database dralelia gets
# 001_DraleLia/db/*.sql in name order.
start_pg() {
  mkdir -p "$RUN_DIR"
  if [ "$(id -u)" = 0 ] && ! runuser -u postgres -- test -x "$RUN_DIR"; then
    PG_DIR="/tmp/dralelia-pg-$PG_PORT"   # user postgres can't reach $RUN_DIR
  fi
  if [ ! -f "$PG_DIR/PG_VERSION" ]; then
    rm -rf "$PG_DIR"; mkdir -p "$PG_DIR"
    [ "$(id -u)" = 0 ] && chown postgres "$PG_DIR"
    as_pg "$PG_BIN/initdb" -D "$PG_DIR" -U postgres -A trust -E UTF8 --locale=C.UTF-8 >"$PG_DIR.log"
  fi
  touch "$PG_DIR.log"; [ "$(id -u)" = 0 ] && chown postgres "$PG_DIR.log"
  as_pg "$PG_BIN/pg_ctl" -D "$PG_DIR" status >/dev/null ||
    as_pg "$PG_BIN/pg_ctl" -D "$PG_DIR" -w -s -l "$PG_DIR.log" \
      -o "-p $PG_PORT -c listen_addresses=127.0.0.1 -c unix_socket_directories=''" start
  head -1 "$PG_DIR/postmaster.pid" >"$RUN_DIR/pg.pid"
  if [ -z "$(psql_pg -d postgres -tAc "select 1 from pg_database where datname = 'dralelia'")" ]; then
    psql_pg -d postgres -c "create database dralelia"
    for f in "$ROOT"/001_DraleLia/db/*.sql; do
      [ -f "$f" ] || continue
      psql_pg -d dralelia -f "$f" >>"$PG_DIR.log" 2>&1 ||
        { echo "loading $f failed, see $PG_DIR.log" >&2; psql_pg -d postgres -c "drop database dralelia"; return 1; }
    done
  fi
}

# The SQL Server stand-in (stubs/SqlServer) on $TDS_PORT, running on the database of start_pg.
start_tds() {
  dotnet build -v q --nologo "$ROOT/stubs/SqlServer/SqlServer.csproj" >"$RUN_DIR/tds-build.log" ||
    { cat "$RUN_DIR/tds-build.log" >&2; return 1; }
  dotnet "$ROOT/stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll" "$TDS_PORT" \
    "Host=127.0.0.1;Port=$PG_PORT;Username=postgres;Database=dralelia;Search Path=dbo,public" >"$RUN_DIR/tds.log" 2>&1 &
  echo $! >"$RUN_DIR/tds.pid"
  wait_port "$TDS_PORT"
}

wait_port() {
  for i in $(seq 1 100); do
    (echo >/dev/tcp/127.0.0.1/$1) 2>/dev/null && return 0
    sleep 0.2
  done
  echo "port $1 did not open" >&2; return 1
}

stop_services() {
  local pids=""
  for f in "$RUN_DIR"/*.pid; do
    [ -f "$f" ] || continue
    pids="$pids $(cat "$f")"
    kill "$(cat "$f")" 2>/dev/null || true
    rm -f "$f"
  done
  for p in $pids; do   # until they are gone (PostgreSQL ends when its clients have), so a restart finds the ports free
    for i in $(seq 1 100); do kill -0 "$p" 2>/dev/null || break; sleep 0.1; done
  done
}

start_web() {
  mkdir -p "$RUN_DIR/nginx" "$ROOT/001_DraleLia/src/temp" "$ROOT/001_DraleLia/src/Reporting"
  fastcgi-mono-server4 /applications=/:"$ROOT/001_DraleLia/src" /socket=tcp:127.0.0.1:$FASTCGI_PORT \
    >"$RUN_DIR/fastcgi.log" 2>&1 &
  echo $! >"$RUN_DIR/fastcgi.pid"
  wait_port "$FASTCGI_PORT"
  # The code writes its URLs in mixed case (~/firmen/ and ~/Firmen/): each page answers to any case.
  local rewrites=$(cd "$ROOT/001_DraleLia/src" && find . -iname '*.aspx' -not -path './bin/*' -not -path './obj/*' |
    sed 's|^\.||' | awk '{ re=$0; gsub(/\./, "\\.", re); printf "    rewrite \"(?i)^%s$\" %s break;\n", re, $0 }')
  cat >"$RUN_DIR/nginx/nginx.conf" <<CONF
user root;
worker_processes 1;
pid $RUN_DIR/nginx/nginx.pid;
error_log $RUN_DIR/nginx/error.log;
events { worker_connections 64; }
http {
  access_log $RUN_DIR/nginx/access.log;
  client_body_temp_path $RUN_DIR/nginx/body;
  fastcgi_temp_path $RUN_DIR/nginx/fastcgi;
  proxy_temp_path $RUN_DIR/nginx/proxy;
  uwsgi_temp_path $RUN_DIR/nginx/uwsgi;
  scgi_temp_path $RUN_DIR/nginx/scgi;
  include /etc/nginx/mime.types;
  client_max_body_size 20m;
  charset utf-8;   # Mono sends text/html without its charset
  server {
    listen 127.0.0.1:$WEB_PORT;
    root $ROOT/001_DraleLia/src;
$rewrites
    location / {
      fastcgi_pass 127.0.0.1:$FASTCGI_PORT;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param REQUEST_URI \$uri\$is_args\$args;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
  nginx -c "$RUN_DIR/nginx/nginx.conf" -g "daemon off;" >"$RUN_DIR/nginx.log" 2>&1 &
  echo $! >"$RUN_DIR/nginx.pid"
  wait_port "$WEB_PORT"
}
