# Starts and stops the services of the program (sourced by test.sh and start.sh).
source "$(dirname "${BASH_SOURCE[0]}")/settings.sh"

start_mail() {
  mkdir -p "$RUN_DIR"; [ -d "$MAIL_DIR/new" ] || rm -rf "$MAIL_DIR"
  /usr/bin/python3 -m aiosmtpd -n -l "127.0.0.1:$SMTP_PORT" -c aiosmtpd.handlers.Mailbox "$MAIL_DIR" \
    >"$RUN_DIR/mail.log" 2>&1 &
  echo $! >"$RUN_DIR/mail.pid"
  wait_port "$SMTP_PORT"
}

wait_port() {
  for i in $(seq 1 100); do
    (echo >/dev/tcp/127.0.0.1/$1) 2>/dev/null && return 0
    sleep 0.2
  done
  echo "port $1 did not open" >&2; return 1
}

stop_services() {
  for f in "$RUN_DIR"/*.pid; do
    [ -f "$f" ] || continue
    kill "$(cat "$f")" 2>/dev/null || true
    rm -f "$f"
  done
}

start_web() {
  mkdir -p "$RUN_DIR/nginx" "$ROOT/001_DraleLia/src/temp"
  fastcgi-mono-server4 /applications=/:"$ROOT/001_DraleLia/src" /socket=tcp:127.0.0.1:$FASTCGI_PORT \
    >"$RUN_DIR/fastcgi.log" 2>&1 &
  echo $! >"$RUN_DIR/fastcgi.pid"
  wait_port "$FASTCGI_PORT"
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
  server {
    listen 127.0.0.1:$WEB_PORT;
    root $ROOT/001_DraleLia/src;
    location / {
      fastcgi_pass 127.0.0.1:$FASTCGI_PORT;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
  nginx -c "$RUN_DIR/nginx/nginx.conf" -g "daemon off;" >"$RUN_DIR/nginx.log" 2>&1 &
  echo $! >"$RUN_DIR/nginx.pid"
  wait_port "$WEB_PORT"
}
