#!/usr/bin/env bash
# The IxleVo ERP database on this machine: a private MariaDB instance (Debian's mariadb-server,
# sql_mode MSSQL so the code's [bracketed] names and T-SQL forms parse) that stands in for the
# ERP's SQL Server database. Everything it writes stays under build/ixlevo-db/.
#
#   scripts/ixlevo-db.sh start    install mariadb-server if missing, start the instance if it is
#                                 not running, create the database and load the schema if absent
#   scripts/ixlevo-db.sh reset    start, then drop the database and load the schema afresh
#   scripts/ixlevo-db.sh stop     stop the instance
#   scripts/ixlevo-db.sh status   print the connection settings; exit 1 when not running
#
# Connection: socket build/ixlevo-db/mysqld.sock, or 127.0.0.1 on port $IXLEVO_DB_PORT (3307);
# database ixlevo, user ixlevo, password ixlevo.
set -euo pipefail
root="$(cd "$(dirname "$0")/.." && pwd)"
dir="$root/build/ixlevo-db"
data="$dir/data"
sock="$dir/mysqld.sock"
port="${IXLEVO_DB_PORT:-3307}"
db=ixlevo
schema="$root/116_PrileliaIxleVoCommon/src/Schema"

install() {
  command -v mariadbd >/dev/null || [ -x /usr/sbin/mariadbd ] && return 0
  SUDO=""; [ "$(id -u)" -eq 0 ] || SUDO=sudo
  $SUDO apt-get update
  DEBIAN_FRONTEND=noninteractive $SUDO apt-get install -y mariadb-server
}

client() { mariadb --no-defaults --protocol=socket --socket="$sock" -u"$(id -un)" "$@"; }

running() { mariadb-admin --no-defaults --protocol=socket --socket="$sock" -u"$(id -un)" ping >/dev/null 2>&1; }

start() {
  install
  mkdir -p "$dir"
  if [ ! -d "$data/mysql" ]; then
    mariadb-install-db --no-defaults --user="$(id -un)" --datadir="$data" \
      --auth-root-authentication-method=socket >"$dir/install.log" 2>&1
  fi
  if ! running; then
    (PATH="/usr/sbin:$PATH" mariadbd --no-defaults --user="$(id -un)" --datadir="$data" \
      --socket="$sock" --port="$port" --bind-address=127.0.0.1 --pid-file="$dir/mysqld.pid" \
      --log-error="$dir/error.log" --sql-mode=MSSQL --character-set-server=utf8mb4 \
      --skip-log-bin --innodb-buffer-pool-size=64M >/dev/null 2>&1 &)
    for _ in $(seq 1 60); do running && break; sleep 0.5; done
    running || { echo "The IxleVo database did not start; see $dir/error.log" >&2; exit 1; }
  fi
  if [ -z "$(client -N -e "SHOW DATABASES LIKE '$db'")" ]; then load; fi
}

load() {
  client -e "DROP DATABASE IF EXISTS $db; CREATE DATABASE $db;
    CREATE USER IF NOT EXISTS 'ixlevo'@'localhost' IDENTIFIED BY 'ixlevo';
    CREATE USER IF NOT EXISTS 'ixlevo'@'127.0.0.1' IDENTIFIED BY 'ixlevo';
    GRANT ALL ON $db.* TO 'ixlevo'@'localhost'; GRANT ALL ON $db.* TO 'ixlevo'@'127.0.0.1';"
  for f in "$schema"/*.sql; do client --database="$db" <"$f"; done
}

case "${1:-start}" in
  start) start ;;
  reset) start; load ;;
  stop)
    if running; then mariadb-admin --no-defaults --protocol=socket --socket="$sock" -u"$(id -un)" shutdown; fi ;;
  status)
    running || { echo "not running"; exit 1; }
    echo "Server=$sock;Database=$db;User ID=ixlevo;Password=ixlevo (or Server=127.0.0.1;Port=$port)" ;;
  *) echo "usage: $0 start|reset|stop|status" >&2; exit 2 ;;
esac
