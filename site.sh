#!/usr/bin/env bash
# Builds, starts and stops the maintenance site on http://127.0.0.1:8080/
# (nginx-light in front of mono-fastcgi-server4; SQLite database made from src/App_Data/*.sql).
# Usage: ./site.sh build | start | stop | reset-db | test
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
run=/tmp/manutencao-site
web=$root/src
db=$web/App_Data/Manutencao.db
port=${PORT:-8080}
fcgi=${FCGI_PORT:-9081}
mkdir -p "$run" /tmp/manutencao-mail

build() {
  exec 9>/tmp/manutencao-build.lock; flock 9
  for p in src/Manutencao.vbproj src/DynamicData/Filters/Filters.vbproj "$@"; do
    dotnet build "$root/$p" -nologo -v q -clp:ErrorsOnly
  done
  flock -u 9
}

make_db() {
  rm -f "$db"
  sqlite3 "$db" < "$web/App_Data/schema.sql"
  sqlite3 "$db" < "$web/App_Data/seed.sql"
}

start() {
  [ -f "$db" ] || make_db
  stop >/dev/null 2>&1 || true
  cat > "$run/nginx.conf" <<CONF
worker_processes 1;
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events { worker_connections 64; }
http {
  access_log $run/nginx-access.log;
  client_body_temp_path $run/body; fastcgi_temp_path $run/fastcgi;
  proxy_temp_path $run/proxy; uwsgi_temp_path $run/uwsgi; scgi_temp_path $run/scgi;
  server {
    listen 127.0.0.1:$port;
    root $web;
    location / {
      fastcgi_pass 127.0.0.1:$fcgi;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
  nohup fastcgi-mono-server4 /applications=/:"$web" /socket=tcp:127.0.0.1:$fcgi \
    > "$run/mono.log" 2>&1 &
  echo $! > "$run/mono.pid"
  nginx -c "$run/nginx.conf" -p "$run"
  for _ in $(seq 1 120); do
    code=$(curl -s -o /dev/null -w '%{http_code}' "http://127.0.0.1:$port/login.aspx" || true)
    [ "$code" = 200 ] && { echo "site up on http://127.0.0.1:$port/"; return 0; }
    sleep 1
  done
  echo "site did not start; see $run/mono.log" >&2; return 1
}

stop() {
  local pids=""
  [ -f "$run/nginx.pid" ] && pids=$(cat "$run/nginx.pid") && nginx -c "$run/nginx.conf" -p "$run" -s stop 2>/dev/null || true
  if [ -f "$run/mono.pid" ]; then
    pids="$pids $(cat "$run/mono.pid")"
    pkill -P "$(cat "$run/mono.pid")" 2>/dev/null || true
    kill "$(cat "$run/mono.pid")" 2>/dev/null || true
    rm -f "$run/mono.pid"
  fi
  # Returns once the stopped processes have ended (and let go of their ports), within 10 s.
  for _ in $(seq 1 50); do kill -0 $pids 2>/dev/null || break; sleep 0.2; done
}

case "${1:-}" in
  build) build ;;
  start) start ;;
  stop) stop ;;
  reset-db) make_db ;;
  test)
    build tests/Tests.vbproj
    # The runner runs from the tests' folder with their config: Mono hangs unloading a test AppDomain.
    cp ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.* "$root/tests/bin/"
    cp "$root/tests/bin/Tests.dll.config" "$root/tests/bin/xunit.console.exe.config"
    mono "$root/tests/bin/xunit.console.exe" "$root/tests/bin/Tests.dll" -noappdomain -parallel none ;;
  *) echo "usage: $0 build|start|stop|reset-db|test" >&2; exit 2 ;;
esac
