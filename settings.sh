# Settings of the start command and the tests: ports and folders, in one place.
# 001_DraleLia/src/web.config and tests/DraleLia.Tests/App.config name SMTP_PORT and TDS_PORT too.
ROOT="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
RUN_DIR="${RUN_DIR:-$ROOT/.run}"              # logs, pid files, mail, database cluster (git-ignored)
MAIL_DIR="$RUN_DIR/mail"          # every mail the program sends lands here (Maildir: new/)
SMTP_PORT=${SMTP_PORT:-2525}                    # the mail catcher (Debian's python3-aiosmtpd)
WEB_PORT=${WEB_PORT:-8088}                     # nginx: http://127.0.0.1:$WEB_PORT/
FASTCGI_PORT=${FASTCGI_PORT:-9088}                 # fastcgi-mono-server4 behind nginx
PG_PORT=${PG_PORT:-5433}                      # PostgreSQL cluster of the project's own
PG_DIR="$RUN_DIR/pg"
TDS_PORT=${TDS_PORT:-14330}                    # stubs/SqlServer, the SQL Server stand-in
export MONO_IOMAP=all
