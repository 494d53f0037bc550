#!/usr/bin/env bash
# Installs and builds everything, starts the site on a fresh database, runs the tests, stops it.
source "$(dirname "$0")/scripts/common.sh"
install_packages
build
stop_all
trap stop_all EXIT
start_db fresh
start_site
dotnet test "$ROOT/tests/MeetingRoom.Tests.vbproj" -nologo
