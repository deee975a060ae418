# Shared by scripts/start and scripts/test: installs, builds and runs the site's stack
# (MariaDB, fastcgi-mono-server4, nginx) with everything kept under .run/ in the checkout.
ROOT=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
RUN=$ROOT/.run
DB_PORT=3317 FCGI_PORT=9017 WEB_PORT=8080
SQL="mariadb --no-defaults -S $RUN/mysql.sock -uroot"

install_packages() {
  command -v fastcgi-mono-server4 >/dev/null && command -v nginx >/dev/null && command -v mariadbd >/dev/null && return
  apt-get update -q >/dev/null
  DEBIAN_FRONTEND=noninteractive apt-get install -y -q mono-complete mono-fastcgi-server4 nginx mariadb-server >/dev/null
}

build_site() {
  dotnet build "$ROOT/src/App.vbproj" -nologo -v q
}

stop_stack() {
  for name in nginx fastcgi mysql; do
    [ -f "$RUN/$name.pid" ] && kill "$(cat "$RUN/$name.pid")" 2>/dev/null
    rm -f "$RUN/$name.pid"
  done
  sleep 1
}

# start_stack fresh|keep: fresh drops the database and loads it again from src/App_Data.
start_stack() {
  stop_stack
  mkdir -p "$RUN/nginx"
  if [ ! -d "$RUN/db/mysql" ]; then
    mariadb-install-db --no-defaults --datadir="$RUN/db" --user=root --auth-root-authentication-method=socket >/dev/null
  fi
  mariadbd --no-defaults --datadir="$RUN/db" --socket="$RUN/mysql.sock" --port=$DB_PORT --bind-address=127.0.0.1 \
    --user=root --pid-file="$RUN/mysql.pid" --log-error="$RUN/mysql.err" &
  for _ in $(seq 60); do $SQL -e 'SELECT 1' >/dev/null 2>&1 && break; sleep 1; done
  if [ "$1" = fresh ] || ! $SQL -e 'USE inventory' 2>/dev/null; then
    $SQL -e "DROP DATABASE IF EXISTS inventory; CREATE DATABASE inventory CHARACTER SET utf8mb4;
      CREATE USER IF NOT EXISTS 'inventory'@'localhost' IDENTIFIED BY 'inventory';
      CREATE USER IF NOT EXISTS 'inventory'@'127.0.0.1' IDENTIFIED BY 'inventory';
      GRANT ALL ON inventory.* TO 'inventory'@'localhost'; GRANT ALL ON inventory.* TO 'inventory'@'127.0.0.1';"
    cat "$ROOT/src/App_Data/schema.sql" "$ROOT/src/App_Data/data.sql" | $SQL inventory
  fi
  MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$ROOT/src" /socket=tcp:127.0.0.1:$FCGI_PORT \
    /logfile="$RUN/fastcgi.log" >"$RUN/fastcgi.out" 2>&1 &
  echo $! >"$RUN/fastcgi.pid"
  sed -e "s|@RUN@|$RUN|g" -e "s|@ROOT@|$ROOT|g" -e "s|@WEB_PORT@|$WEB_PORT|g" -e "s|@FCGI_PORT@|$FCGI_PORT|g" \
    "$ROOT/scripts/nginx.conf" >"$RUN/nginx.conf"
  nginx -c "$RUN/nginx.conf"
  for _ in $(seq 120); do
    [ "$(curl -s -o /dev/null -w '%{http_code}' "http://127.0.0.1:$WEB_PORT/logout.aspx")" = 200 ] && return 0
    sleep 1
  done
  echo "the site did not answer; see $RUN/fastcgi.out" >&2
  return 1
}
