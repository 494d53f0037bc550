#!/usr/bin/env bash
# Installs, builds and starts the site at http://127.0.0.1:8080/ and keeps it running until stopped.
source "$(dirname "$0")/scripts/common.sh"
install_packages
build
stop_all
trap stop_all EXIT INT TERM
start_db
start_site
echo "The site runs at http://127.0.0.1:$SITE_PORT/ (Ctrl+C stops it)"
wait
