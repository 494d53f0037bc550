# Shared steps of start.sh and test.sh: install, build, and start or stop MariaDB, the SQL Server
# stand-in, the Mono FastCGI host and nginx. Runtime files go into .run/ (not tracked).
set -eu
ROOT=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
RUN=$ROOT/.run
DB_NAME=MeetingRoom
DB_USER=meetingroom
DB_PASSWORD=Mr2026db
DB_PORT=3307
TDS_PORT=14330
FCGI_PORT=9081
SITE_PORT=8080
mkdir -p "$RUN/tmp" "$RUN/nginx"

install_packages() {
  local need="" p
  for p in mono-devel libmono-i18n4.0-all libmono-system-web-mvc3.0-cil libmono-system-data-linq4.0-cil \
           mono-fastcgi-server4 nginx-light mariadb-server curl; do
    dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"
  done
  if [ -n "$need" ]; then
    apt-get update -q
    DEBIAN_FRONTEND=noninteractive apt-get install -y -q $need
  fi
}

build() {
  dotnet build "$ROOT/src/MeetingRoom.vbproj" -nologo -v q
  dotnet build "$ROOT/stubs/SqlServer/SqlServer.vbproj" -nologo -v q -o "$RUN/sqlserver"
}

sql() { mariadb --no-defaults -S "$RUN/mysql.sock" -uroot "$@"; }

start_db() { # $1 = fresh: reload the schema even when the database exists
  if [ ! -d "$RUN/mysql/mysql" ]; then
    mariadb-install-db --no-defaults --datadir="$RUN/mysql" --user=root >"$RUN/mysql-install.log"
  fi
  mariadbd --no-defaults --datadir="$RUN/mysql" --socket="$RUN/mysql.sock" --port=$DB_PORT \
    --bind-address=127.0.0.1 --user=root --pid-file="$RUN/mysql.pid" --log-error="$RUN/mysql.err" \
    --character-set-server=utf8mb4 --collation-server=utf8mb4_general_ci &
  for _ in $(seq 60); do sql -e "SELECT 1" >/dev/null 2>&1 && break; sleep 1; done
  if [ "${1:-}" = fresh ] || ! sql -e "USE $DB_NAME" 2>/dev/null; then
    sql -e "DROP DATABASE IF EXISTS $DB_NAME; CREATE DATABASE $DB_NAME;"
    sql $DB_NAME <"$ROOT/db/MeetingRoom.sql"
  fi
  sql -e "CREATE USER IF NOT EXISTS '$DB_USER'@'127.0.0.1' IDENTIFIED BY '$DB_PASSWORD';
          GRANT ALL ON $DB_NAME.* TO '$DB_USER'@'127.0.0.1';"
}

start_site() {
  dotnet "$RUN/sqlserver/SqlServer.dll" $TDS_PORT 127.0.0.1 $DB_PORT >"$RUN/sqlserver.log" 2>&1 &
  echo $! >"$RUN/sqlserver.pid"
  (cd "$ROOT/src" && PATH="$ROOT/stubs:$PATH" TMPDIR="$RUN/tmp" MONO_IOMAP=all \
    MONO_REGISTRY_PATH="$ROOT/settings/registry" \
    fastcgi-mono-server4 /applications=/:"$ROOT/src" /socket=tcp:127.0.0.1:$FCGI_PORT \
    >"$RUN/fastcgi.log" 2>&1 & echo $! >"$RUN/fastcgi.pid")
  sed -e "s|@RUN@|$RUN|g; s|@ROOT@|$ROOT|g; s|@SITE_PORT@|$SITE_PORT|g; s|@FCGI_PORT@|$FCGI_PORT|g" \
    "$ROOT/scripts/nginx.conf" >"$RUN/nginx.conf"
  nginx -c "$RUN/nginx.conf" -p "$RUN/nginx"
  for _ in $(seq 120); do
    curl -sf -o /dev/null "http://127.0.0.1:$SITE_PORT/Home/Index" && return 0
    sleep 1
  done
  echo "the site did not start; see $RUN/fastcgi.log" >&2
  return 1
}

stop_all() {
  [ -f "$RUN/nginx.pid" ] && kill "$(cat "$RUN/nginx.pid")" 2>/dev/null || true
  local f
  for f in fastcgi sqlserver mysql; do
    [ -f "$RUN/$f.pid" ] && kill "$(cat "$RUN/$f.pid")" 2>/dev/null || true
  done
  pkill -f "fastcgi-mono-server4.exe.*$FCGI_PORT" 2>/dev/null || true
  sleep 2
}
