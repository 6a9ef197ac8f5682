#!/usr/bin/env bash
# Starts the program. For now it only builds the web application into its web root's bin/.
set -e
cd "$(dirname "$0")"
dotnet build 001_DraleLia/src/DraleLia.vbproj
