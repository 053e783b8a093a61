#!/usr/bin/env bash
# The database: MariaDB on a private data folder (.data/mysql, port 3307) and the SQL Server stand-in
# (stubs/SqlServer, TDS on 127.0.0.1:1433) in front of it.
#   db.sh start   start both (first start: create the data folder, database Excise, schema and seed)
#   db.sh stop    stop both
#   db.sh status  say what runs
set -euo pipefail
cd "$(dirname "$0")/.."
ROOT="$(pwd)"
DATA="$ROOT/.data"
MYDIR="$DATA/mysql"
SOCK="$DATA/mysql.sock"
MYPORT="${EXCISE_MYSQL_PORT:-3307}"
TDSPORT="${EXCISE_SQL_PORT:-1433}"
CNF="$DATA/my.cnf"
STANDIN_DIR="$ROOT/stubs/SqlServer"
STANDIN_DLL="$STANDIN_DIR/bin/Release/net10.0/SqlServer.dll"
SCHEMA="$ROOT/FENRIZAExciseRemoting/Database/Excise.Schema.sql"
SEED="$ROOT/FENRIZAExciseRemoting/Database/Excise.Seed.sql"
export EXCISE_MYSQL="Server=127.0.0.1;Port=$MYPORT;Database=Excise;User ID=excise;Password=excise"

mysql_root() { mariadb --no-defaults -S "$SOCK" -u root "$@"; }

alive() { [ -f "$1" ] && kill -0 "$(cat "$1")" 2>/dev/null; }

port_open() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }

write_cnf() {
  cat >"$CNF" <<EOF
[mariadbd]
datadir=$MYDIR
socket=$SOCK
pid-file=$DATA/mysql.pid
port=$MYPORT
bind-address=127.0.0.1
lower_case_table_names=1
character-set-server=utf8mb4
collation-server=utf8mb4_general_ci
sql_mode=MSSQL,STRICT_ALL_TABLES,NO_BACKSLASH_ESCAPES,NO_ENGINE_SUBSTITUTION
default_time_zone=SYSTEM
log-error=$DATA/mysql.err
skip-log-bin
innodb_strict_mode=OFF
max_allowed_packet=256M
EOF
}

start_mysql() {
  mkdir -p "$DATA"
  write_cnf
  local user=()
  [ "$(id -u)" = 0 ] && user=(--user=root)
  if [ ! -d "$MYDIR/mysql" ]; then
    mariadb-install-db --defaults-file="$CNF" "${user[@]}" --auth-root-authentication-method=socket \
      --skip-test-db >"$DATA/install-db.log" 2>&1
  fi
  if ! alive "$DATA/mysql.pid"; then
    nohup mariadbd --defaults-file="$CNF" "${user[@]}" >/dev/null 2>&1 9>&- &
    for _ in $(seq 1 60); do
      mysql_root -e 'select 1' >/dev/null 2>&1 && break
      sleep 0.5
    done
    mysql_root -e 'select 1' >/dev/null || { echo "MariaDB did not start (see $DATA/mysql.err)" >&2; exit 1; }
  fi
  mysql_root <<'EOF'
CREATE DATABASE IF NOT EXISTS Excise CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;
CREATE USER IF NOT EXISTS 'excise'@'127.0.0.1' IDENTIFIED BY 'excise';
CREATE USER IF NOT EXISTS 'excise'@'localhost' IDENTIFIED BY 'excise';
GRANT ALL PRIVILEGES ON Excise.* TO 'excise'@'127.0.0.1';
GRANT ALL PRIVILEGES ON Excise.* TO 'excise'@'localhost';
EOF
}

build_standin() {
  if [ ! -f "$STANDIN_DLL" ] || [ -n "$(find "$STANDIN_DIR" -name '*.cs' -newer "$STANDIN_DLL" -print -quit)" ]; then
    dotnet build "$STANDIN_DIR/SqlServer.csproj" -c Release -nologo -v q >"$DATA/standin-build.log" 2>&1 \
      || { cat "$DATA/standin-build.log" >&2; exit 1; }
  fi
}

start_standin() {
  if ! alive "$DATA/standin.pid"; then
    nohup dotnet "$STANDIN_DLL" --port "$TDSPORT" >>"$DATA/standin.log" 2>&1 9>&- &
    echo $! >"$DATA/standin.pid"
  fi
  for _ in $(seq 1 60); do
    port_open "$TDSPORT" && return 0
    sleep 0.5
  done
  echo "The SQL Server stand-in did not start (see $DATA/standin.log)" >&2
  exit 1
}

load_schema() {
  local n
  n=$(mysql_root -N -e "select count(*) from information_schema.tables where table_schema='excise' and table_name <> '_tsql_procedure'")
  if [ "$n" = 0 ] && [ -f "$SCHEMA" ]; then
    echo "Loading the schema and the seed data"
    dotnet "$STANDIN_DLL" --run-script "$SCHEMA"
    [ -f "$SEED" ] && dotnet "$STANDIN_DLL" --run-script "$SEED"
  fi
  return 0
}

stop_pid() {
  if alive "$1"; then
    kill "$(cat "$1")"
    for _ in $(seq 1 60); do alive "$1" || break; sleep 0.5; done
  fi
  rm -f "$1"
}

lock() {
  # one db.sh at a time (test projects may start the database side by side)
  mkdir -p "$DATA"
  exec 9>"$DATA/db.lock"
  flock 9
}

case "${1:-}" in
  start)
    lock
    start_mysql
    build_standin
    # The schema is loaded before the stand-in listens: tests take an answering port as a ready database.
    load_schema
    start_standin
    echo "Database up: SQL Server stand-in on 127.0.0.1:$TDSPORT, MariaDB on 127.0.0.1:$MYPORT"
    ;;
  stop)
    lock
    stop_pid "$DATA/standin.pid"
    stop_pid "$DATA/mysql.pid"
    ;;
  status)
    alive "$DATA/mysql.pid" && echo "MariaDB: running (port $MYPORT)" || echo "MariaDB: stopped"
    alive "$DATA/standin.pid" && echo "stand-in: running (port $TDSPORT)" || echo "stand-in: stopped"
    ;;
  *)
    echo "usage: $0 start|stop|status" >&2
    exit 2
    ;;
esac
