#!/usr/bin/env bash
# Starts the program: mail catcher, PostgreSQL (loading the database when it is empty), the SQL Server
# stand-in, fastcgi-mono-server4 and nginx, all on 127.0.0.1. Ctrl-C stops them all.
#   bash start.sh          start and wait for Ctrl-C
#   bash start.sh detach   start and return (stop later with: bash start.sh stop)
#   bash start.sh stop     stop what a detached start left running
set -e
cd "$(dirname "$0")"
source services.sh
mkdir -p "$RUN_DIR"
if [ "$1" = stop ]; then stop_services; exit 0; fi
stop_services
dotnet build 001_DraleLia/src/DraleLia.vbproj -v q -nologo
[ "$1" = detach ] || trap stop_services EXIT INT TERM
start_mail
start_pg
start_tds
start_web
echo "DraleLia runs at http://127.0.0.1:$WEB_PORT/Default.aspx (mails in $MAIL_DIR/new)"
[ "$1" = detach ] || wait
