#!/usr/bin/env bash
# Installs what the build, the tests and the start command need (Debian's packages; NuGet comes with dotnet restore).
set -e
pkgs="mono-complete mono-fastcgi-server4 nginx postgresql python3-aiosmtpd libreoffice-writer-nogui"
missing=""
for p in $pkgs; do dpkg -s "$p" >/dev/null 2>&1 || missing="$missing $p"; done
if [ -n "$missing" ]; then
  apt-get update -q
  DEBIAN_FRONTEND=noninteractive apt-get install -y -q --no-install-recommends $missing
fi
