#!/usr/bin/env bash
# Starts Excise on this machine, everything on 127.0.0.1: the database (scripts/db.sh: MariaDB + the SQL Server
# stand-in), the SMTP sink (stubs/SmtpSink, mails kept in .data/mail), the payment servers stand-in
# (stubs/PaymentServers), fastcgi-mono-server4 serving
# FENRIZAExciseExciseWeb and nginx in front of it (conf written to .data/ from scripts/nginx.conf.template).
#   start.sh         start all and stay in the foreground; Ctrl-C stops all
#   start.sh stop    stop all (from another shell)
set -euo pipefail
cd "$(dirname "$0")/.."
ROOT="$(pwd)"
DATA="$ROOT/.data"
SITE="$ROOT/FENRIZAExciseExciseWeb"
HTTP_PORT="${EXCISE_HTTP_PORT:-8080}"
FASTCGI_PORT="${EXCISE_FASTCGI_PORT:-9000}"
SMTP_PORT="${EXCISE_SMTP_PORT:-2525}"
PAY_PORT="${EXCISE_PAYMENT_PORT:-8090}"

pid_of() { cat "$1" 2>/dev/null || true; }

alive() { local p; p=$(pid_of "$1"); [ -n "$p" ] && kill -0 "$p" 2>/dev/null; }

# ss asks without connecting (a probe connection makes fastcgi-mono-server4 log an error); else /dev/tcp.
port_open() {
  if command -v ss >/dev/null; then ss -Hltn "sport = :$1" | grep -q .; else (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; fi
}

wait_port() {
  for _ in $(seq 1 120); do
    port_open "$1" && return 0
    sleep 0.5
  done
  echo "$2 did not start (see $3)" >&2
  return 1
}

stop_pid() {
  local p; p=$(pid_of "$1")
  if [ -n "$p" ] && kill -0 "$p" 2>/dev/null; then
    kill "$p" 2>/dev/null || true
    for _ in $(seq 1 40); do kill -0 "$p" 2>/dev/null || break; sleep 0.25; done
    kill -9 "$p" 2>/dev/null || true
  fi
  rm -f "$1"
}

stop_all() {
  stop_pid "$DATA/nginx.pid"
  stop_pid "$DATA/fastcgi.pid"
  stop_pid "$DATA/smtpsink.pid"
  stop_pid "$DATA/paymentservers.pid"
  bash "$ROOT/scripts/db.sh" stop
}

if [ "${1:-}" = "stop" ]; then
  if alive "$DATA/start.pid"; then
    kill "$(pid_of "$DATA/start.pid")" 2>/dev/null || true   # its trap stops the rest
    for _ in $(seq 1 120); do alive "$DATA/start.pid" || break; sleep 0.5; done
  fi
  stop_all
  rm -f "$DATA/start.pid"
  echo "Excise stopped"
  exit 0
fi

if alive "$DATA/start.pid"; then
  echo "Excise is already running (pid $(pid_of "$DATA/start.pid")); stop it with: scripts/start.sh stop" >&2
  exit 1
fi

mkdir -p "$DATA/nginx" "$DATA/mail" "$DATA/tmp" "$SITE/uploads"
# Paths the code writes as C:\temp\… land under .data/tmp (MONO_IOMAP maps the backslashes, not the drive).
mkdir -p "$DATA/tmp/C:/temp"
echo $$ >"$DATA/start.pid"
stopping=0
on_exit() {
  [ "$stopping" = 1 ] && return
  stopping=1
  echo
  echo "Stopping Excise"
  stop_all
  rm -f "$DATA/start.pid"
}
trap on_exit EXIT
trap 'exit 130' INT TERM

# The site's code-behind and its browser scripts.
if [ ! -f "$SITE/bin/FENRIZAExciseExciseWeb.dll" ]; then
  dotnet build "$SITE/FENRIZAExciseExciseWeb.vbproj" -nologo -v q
fi
mkdir -p "$SITE/Scripts"
[ -f "$ROOT/node_modules/jquery/dist/jquery.min.js" ] || npm install --no-audit --no-fund
cp "$ROOT/node_modules/jquery/dist/jquery.min.js" "$SITE/Scripts/jquery.min.js"
cp "$ROOT/stubs/web-controls.js" "$SITE/Scripts/web-controls.js"
mkdir -p "$SITE/js/jQuery"   # Utilities.RegisterJQuery names ~/js/jQuery/jquery-3.5.1.min.js (package.json pins 3.5.1)
cp "$ROOT/node_modules/jquery/dist/jquery.min.js" "$SITE/js/jQuery/jquery-3.5.1.min.js"

bash "$ROOT/scripts/db.sh" start

# Stand-ins of outside servers (.NET programs under stubs/): NAME PORT ARGS...
start_standin() {
  local name=$1 port=$2 dir="$ROOT/stubs/$1" dll="$ROOT/stubs/$1/bin/Release/net10.0/$1.dll"
  shift 2
  if [ ! -f "$dll" ] || [ -n "$(find "$dir" -name '*.cs' -newer "$dll" -print -quit)" ]; then
    dotnet build "$dir/$name.csproj" -c Release -nologo -v q >"$DATA/$name-build.log" 2>&1 \
      || { cat "$DATA/$name-build.log" >&2; exit 1; }
  fi
  nohup dotnet "$dll" --port "$port" "$@" >>"$DATA/$name.log" 2>&1 &
  echo $! >"$DATA/${name,,}.pid"
  wait_port "$port" "$name" "$DATA/$name.log"
}
start_standin SmtpSink "$SMTP_PORT" --dir "$DATA/mail"
start_standin PaymentServers "$PAY_PORT" --dir "$DATA/payments"

# Mono's ASP.NET over FastCGI. Temporary files (Path.GetTempPath, ASP.NET's compiled markup) go to .data/tmp.
# Mono's managed (polling) file watcher: with inotify Mono takes one instance per watched markup file and runs out
# at the kernel's per-user limit of 128 ("Too many open files").
# It runs in .data/tmp, where paths the code writes relative to the working folder (C:\temp\... on Windows) land.
(cd "$DATA/tmp" && TMPDIR="$DATA/tmp" MONO_IOMAP=all MONO_URI_DOTNETRELATIVEORABSOLUTE=true MONO_MANAGED_WATCHER=enabled exec nohup fastcgi-mono-server4 \
  --applications="/:$SITE" --socket="tcp:127.0.0.1:$FASTCGI_PORT" --logfile="$DATA/fastcgi.log" --loglevels=Standard \
  >>"$DATA/fastcgi-console.log" 2>&1) &
echo $! >"$DATA/fastcgi.pid"
wait_port "$FASTCGI_PORT" "fastcgi-mono-server4" "$DATA/fastcgi.log"

# nginx.
user_line=""
[ "$(id -u)" = 0 ] && user_line="user root;"
sed -e "s|@USER_LINE@|$user_line|" -e "s|@DATA@|$DATA|g" -e "s|@SITE@|$SITE|g" \
  -e "s|@HTTP_PORT@|$HTTP_PORT|g" -e "s|@FASTCGI_PORT@|$FASTCGI_PORT|g" \
  "$ROOT/scripts/nginx.conf.template" >"$DATA/nginx.conf"
nohup nginx -p "$DATA/nginx" -e "$DATA/nginx-error.log" -c "$DATA/nginx.conf" >>"$DATA/nginx-error.log" 2>&1 &
wait_port "$HTTP_PORT" "nginx" "$DATA/nginx-error.log"

cat <<EOF

Excise runs at http://127.0.0.1:$HTTP_PORT/
  staff login:    admin / Admin#2026
  taxpayer login: taxpayer / Taxpayer#2026
  mails sent by the site: $DATA/mail/*.eml
  payment servers stand-in: http://127.0.0.1:$PAY_PORT/ (requests and replies in $DATA/payments/)
  logs: $DATA/fastcgi.log, $DATA/nginx-error.log, $DATA/standin.log
Ctrl-C (or scripts/start.sh stop from another shell) stops it.
EOF

# Stay in the foreground while the web server runs.
interrupted=0
trap 'interrupted=1' INT TERM
while [ "$interrupted" = 0 ] && alive "$DATA/fastcgi.pid" && alive "$DATA/nginx.pid"; do
  sleep 1 &
  wait $! || true
done
[ "$interrupted" = 1 ] && exit 0
echo "The web server stopped (see $DATA/fastcgi.log, $DATA/nginx-error.log)" >&2
exit 1
