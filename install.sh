#!/usr/bin/env bash
# Installs what the build, the tests and the start command need (Debian's packages; NuGet comes with dotnet restore).
set -e
missing() { for p in "$@"; do dpkg -s "$p" >/dev/null 2>&1 || echo "$p"; done; }
pkgs=$(missing mono-complete mono-fastcgi-server4 nginx postgresql python3-aiosmtpd)
lean=$(missing libreoffice-writer-nogui poppler-utils)   # an RTF reader and a PDF reader for the tests
if [ -n "$pkgs$lean" ]; then
  apt-get update -q
  [ -z "$pkgs" ] || DEBIAN_FRONTEND=noninteractive apt-get install -y -q $pkgs
  [ -z "$lean" ] || DEBIAN_FRONTEND=noninteractive apt-get install -y -q --no-install-recommends $lean
fi
