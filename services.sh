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
