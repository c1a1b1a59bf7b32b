#!/usr/bin/env bash
# Starts the whole on 127.0.0.1: MariaDB, the stand-ins in stubs/, fastcgi-mono-server4 and nginx.
#   ./start.sh            build, then start everything
#   ./start.sh stop       stop what it started
#   ./start.sh test       build, start, run every test, stop
#   ./start.sh NNN_Part   run that part's desktop or console program under Mono
set -e
ROOT=$(cd "$(dirname "$0")" && pwd)
RUN=$ROOT/.run
mkdir -p "$RUN"
export MONO_IOMAP=all
# Integrated Security=SSPI logins (013, 027, 029): Mono's client speaks NTLM through gss-ntlmssp with any
# credentials from this file, and the SQL Server stand-in lets them in.
export NTLM_USER_FILE=$RUN/ntlm-user
[ -f "$NTLM_USER_FILE" ] || echo "WORKGROUP:sa:sa" > "$NTLM_USER_FILE"

up() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }

wait_port() { # port, what
  for _ in $(seq 1 240); do up "$1" && return 0; sleep 0.5; done
  echo "start.sh: $2 did not answer on port $1 (see $RUN/*.log)" >&2; return 1
}

stop_pid() { [ -f "$RUN/$1.pid" ] && kill "$(cat "$RUN/$1.pid")" 2>/dev/null || true; rm -f "$RUN/$1.pid"; }

start_mariadb() {
  if [ ! -d "$RUN/mariadb/mysql" ]; then
    mariadb-install-db --no-defaults --datadir="$RUN/mariadb" --user="$(id -un)" \
      --auth-root-authentication-method=normal --skip-test-db > "$RUN/mariadb-install.log" 2>&1
  fi
  if ! up 3306; then
    setsid mariadbd --no-defaults --datadir="$RUN/mariadb" --user="$(id -un)" --bind-address=127.0.0.1 --port=3306 \
      --socket="$RUN/mysqld.sock" --pid-file="$RUN/mariadb.pid" --log-error="$RUN/mariadb.log" \
      --lower-case-table-names=1 --character-set-server=utf8mb4 --collation-server=utf8mb4_general_ci \
      --sql-mode=NO_ENGINE_SUBSTITUTION --log-bin-trust-function-creators=1 > /dev/null 2>&1 &
    wait_port 3306 MariaDB
  fi
  # Each db/NAME.sql is loaded once into the database NAME.
  for sql in "$ROOT"/db/*.sql; do
    [ -f "$sql" ] || continue
    db=$(basename "$sql" .sql)
    if [ ! -f "$RUN/loaded-$db" ] || [ "$sql" -nt "$RUN/loaded-$db" ]; then
      mariadb --socket="$RUN/mysqld.sock" -uroot -e "DROP DATABASE IF EXISTS \`$db\`; CREATE DATABASE \`$db\`"
      mariadb --socket="$RUN/mysqld.sock" -uroot --default-character-set=utf8mb4 "$db" < "$sql"
      touch "$RUN/loaded-$db"; RELOADED=1
    fi
  done
}

start_stubs() {
  local dll=$ROOT/stubs/SqlServer/bin/Debug/SqlServer.dll
  if [ -f "$dll" ] && ! up 1433; then
    setsid dotnet "$dll" > "$RUN/sqlserver.log" 2>&1 & echo $! > "$RUN/sqlserver.pid"
    wait_port 1433 "the SQL Server stand-in"
  fi
  # The SMTP stand-in runs in .run/web like the web host: its mail root is .run/web/C:/Inetpub/mailroot.
  local smtp=$ROOT/stubs/Smtp/bin/Debug/Smtp.exe
  if [ -f "$smtp" ] && ! up 25; then
    mkdir -p "$RUN/web/C:"
    (cd "$RUN/web" && exec setsid mono "$smtp" "$ROOT/stubs/Smtp/sinks.txt") > "$RUN/smtp.log" 2>&1 & echo $! > "$RUN/smtp.pid"
    wait_port 25 "the SMTP stand-in"
  fi
}

# Every web part in the build (a src/ folder with web.config and a built bin/) is one application of
# fastcgi-mono-server4 on port 8080; PelvoRa (044 with 046 and 047) has its own at the site root of 8044.
# The servers run in .run/web, each in a session of its own (they outlive the shell that started them): a C:\ path in the code lands in .run/web/C:/.
start_web() {
  local apps="" part
  for cfg in "$ROOT"/[0-9][0-9][0-9]_*/src/web.config; do
    part=$(basename "$(dirname "$(dirname "$cfg")")")
    [ "$part" = 044_PelvoRa ] && continue
    ls "$ROOT/$part"/src/bin/*.dll > /dev/null 2>&1 || continue
    apps="$apps${apps:+,}/$part:$ROOT/$part/src"; WEB_PARTS="$WEB_PARTS $part"
  done
  mkdir -p "$RUN/web/C:" "$RUN/nginx"
  # A database loaded anew makes what the running applications cache stale: they start again.
  if [ -n "$RELOADED" ]; then
    stop_pid fastcgi; stop_pid fastcgi-pelvora
    while up 9080 || up 9044; do sleep 0.5; done
  fi
  if ! up 9080; then
    (cd "$RUN/web" && exec setsid fastcgi-mono-server4 --applications="$apps" --socket=tcp:127.0.0.1:9080 \
      --logfile="$RUN/fastcgi.log" --loglevels=Standard > "$RUN/fastcgi.out" 2>&1) & echo $! > "$RUN/fastcgi.pid"
  fi
  if [ -f "$ROOT/044_PelvoRa/src/web.config" ] && ! up 9044; then
    (cd "$RUN/web" && exec setsid fastcgi-mono-server4 --applications="/:$ROOT/044_PelvoRa/src" --socket=tcp:127.0.0.1:9044 \
      --logfile="$RUN/fastcgi-pelvora.log" --loglevels=Standard > "$RUN/fastcgi-pelvora.out" 2>&1) &
    echo $! > "$RUN/fastcgi-pelvora.pid"
  fi
  local fcgi='include /etc/nginx/fastcgi.conf; fastcgi_param PATH_INFO ""; fastcgi_index Default.aspx;'
  cat > "$RUN/nginx/nginx.conf" <<EOF
$([ "$(id -u)" = 0 ] && echo "user root;")
pid $RUN/nginx.pid;
error_log $RUN/nginx/error.log;
events { worker_connections 256; }
http {
  include /etc/nginx/mime.types;
  access_log $RUN/nginx/access.log;
  client_max_body_size 64m;
  client_body_temp_path $RUN/nginx/body; fastcgi_temp_path $RUN/nginx/fastcgi;
  proxy_temp_path $RUN/nginx/proxy; uwsgi_temp_path $RUN/nginx/uwsgi; scgi_temp_path $RUN/nginx/scgi;
  fastcgi_read_timeout 300s;
  server { listen 127.0.0.1:8080; location / { $fcgi fastcgi_pass 127.0.0.1:9080; } }
  server { listen 127.0.0.1:8044; location / { $fcgi fastcgi_pass 127.0.0.1:9044; } }
}
EOF
  up 8080 || setsid nginx -c "$RUN/nginx/nginx.conf"
  wait_port 9080 fastcgi-mono-server4; wait_port 8080 nginx
}

case "${1:-}" in
  stop)
    for p in nginx fastcgi fastcgi-pelvora smtp sqlserver; do stop_pid $p; done
    [ -f "$RUN/mariadb.pid" ] && kill "$(cat "$RUN/mariadb.pid")" 2>/dev/null || true
    for _ in $(seq 1 60); do up 3306 || up 1433 || up 25 || up 8080 || up 9080 || up 9044 || exit 0; sleep 0.5; done
    exit 0 ;;
  test)
    "$0" || { "$0" stop; exit 1; }
    status=0
    # The WinForms tests need a display: Xvfb gives one.
    xvfb-run -a dotnet test "$ROOT/Enterprise.sln" --no-build --logger "console;verbosity=normal" || status=$?
    "$0" stop
    exit $status ;;
  [0-9][0-9][0-9]_*)
    part=${1%/}; shift
    # A library part's example program (example/) runs in its place.
    proj=$(ls "$ROOT/$part"/example/*.csproj "$ROOT/$part"/src/*.*proj 2>/dev/null | head -n 1)
    flock "$RUN/build.lock" dotnet build "$proj" -v q -nologo > "$RUN/build-$part.log" 2>&1 \
      || { tail -n 30 "$RUN/build-$part.log"; exit 1; }
    exe=$(ls "$(dirname "$proj")"/bin/Debug/*.exe 2>/dev/null | head -n 1)
    [ -n "$exe" ] || { echo "start.sh: $part is no program; see README" >&2; exit 1; }
    cd "$(dirname "$exe")"
    if [ -z "${DISPLAY:-}" ] && grep -q "System.Windows.Forms" <(monodis --assemblyref "$exe" 2>/dev/null); then
      exec xvfb-run -a mono "$exe" "$@"
    fi
    exec mono "$exe" "$@" ;;
  "") ;;
  *) echo "usage: ./start.sh [stop|test|NNN_Part]" >&2; exit 2 ;;
esac

flock "$RUN/build.lock" dotnet build "$ROOT/Enterprise.sln" -v q -nologo > "$RUN/build.log" 2>&1 || { tail -n 30 "$RUN/build.log"; exit 1; }
RELOADED=""; WEB_PARTS=""
start_mariadb
start_stubs
start_web
# The first request of an application compiles its pages: make it here, once.
for part in $WEB_PARTS; do
  curl -s -o /dev/null --max-time 300 "http://127.0.0.1:8080/$part/" || true
  echo "http://127.0.0.1:8080/$part/"
done
if [ -f "$ROOT/044_PelvoRa/src/web.config" ]; then
  wait_port 9044 "fastcgi-mono-server4 (PelvoRa)"
  curl -s -o /dev/null --max-time 300 http://127.0.0.1:8044/ || true
  echo "http://127.0.0.1:8044/ (PelvoRa)"
fi
echo "started; ./start.sh stop stops it"
