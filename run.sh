#!/usr/bin/env bash
# Builds and runs the library back end on 127.0.0.1 (see README.md).
#   bash run.sh start   build, start PostgreSQL (schema loaded on first start), the services and the web catalogue
#   bash run.sh stop    stop all of it
#   bash run.sh test    start, run every test project, stop
set -euo pipefail
ROOT=$(cd "$(dirname "$0")" && pwd)
RUN="$ROOT/.run"
PG_BIN=/usr/lib/postgresql/15/bin
PG_PORT=5433
DB=biblioteca
PGD="$RUN/pg"   # PostgreSQL runs as its own user: where it cannot reach this folder, under /tmp
if [ "$(id -u)" = 0 ] && ! su postgres -s /bin/sh -c "test -x '$ROOT'" 2>/dev/null; then
  PGD="/tmp/biblioteca-pg-$(printf %s "$ROOT" | md5sum | cut -c1-8)"
fi
export MONO_IOMAP=all   # lets the code's "\wss.txt" paths open under Mono
# name, site folder, project, nginx port, FastCGI port, page that answers once started
SITES=(
  "acervo 002_ServicioAcervo2/src ServicioAcervo2.vbproj 8081 19081 Acervo.svc"
  "alumno 003_ServicioAlumnos/src ServicioAlumnos.vbproj 8082 19082 Alumno.svc"
  "catalogo 001_CatalogoWeb/src CatalogoWeb.csproj 8080 19080 Home/Index"
)

as_postgres() { if [ "$(id -u)" = 0 ]; then (cd / && su postgres -s /bin/sh -c "$1"); else sh -c "$1"; fi; }
psql_db() { psql -h 127.0.0.1 -p "$PG_PORT" -U postgres -v ON_ERROR_STOP=1 -q "$@"; }

start_db() {
  mkdir -p "$PGD"
  [ "$(id -u)" = 0 ] && chown postgres "$PGD"
  [ -f "$PGD/data/PG_VERSION" ] || as_postgres "$PG_BIN/initdb -D $PGD/data -U postgres --auth=trust -E UTF8 --locale=C.UTF-8 >/dev/null"
  as_postgres "$PG_BIN/pg_ctl -D $PGD/data status >/dev/null" ||
    as_postgres "$PG_BIN/pg_ctl -D $PGD/data -l $PGD/log -o '-c listen_addresses=127.0.0.1 -p $PG_PORT -k $PGD' -w start >/dev/null"
  if [ -z "$(psql_db -d postgres -tAc "SELECT 1 FROM pg_database WHERE datname = '$DB'")" ]; then
    psql_db -d postgres -c "CREATE DATABASE $DB"
    psql_db -d "$DB" -f "$ROOT/db/schema.sql"
  fi
}

start_sites() {
  local conf="$RUN/nginx.conf" name dir proj port fport page
  mkdir -p "$RUN/nginx"
  printf 'pid %s/nginx.pid;\nerror_log %s/nginx/error.log;\nevents {}\nhttp {\n  access_log off;\n' "$RUN" "$RUN" > "$conf"
  for t in client_body proxy fastcgi uwsgi scgi; do echo "  ${t}_temp_path $RUN/nginx/$t;" >> "$conf"; done
  for site in "${SITES[@]}"; do
    read -r name dir proj port fport page <<< "$site"
    nohup fastcgi-mono-server4 /applications=/:"$ROOT/$dir" /socket=tcp:127.0.0.1:"$fport" > "$RUN/$name.log" 2>&1 &
    echo $! > "$RUN/$name.pid"
    cat >> "$conf" <<NGINX
  server {
    listen 127.0.0.1:$port;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      root $ROOT/$dir;
      fastcgi_pass 127.0.0.1:$fport;
    }
  }
NGINX
  done
  echo "}" >> "$conf"
  nginx -c "$conf"
  for site in "${SITES[@]}"; do
    read -r name dir proj port fport page <<< "$site"
    for _ in $(seq 120); do
      curl -sf -o /dev/null "http://127.0.0.1:$port/$page" && break
      sleep 1
    done
    curl -sf -o /dev/null "http://127.0.0.1:$port/$page" || { echo "$name did not start: see $RUN/$name.log" >&2; exit 1; }
    echo "$name: http://127.0.0.1:$port/$page"
  done
}

build() {
  for site in "${SITES[@]}"; do
    read -r name dir proj port fport page <<< "$site"
    dotnet build "$ROOT/$dir/$proj" -nologo -v q -clp:ErrorsOnly
  done
}

stop() {
  [ -f "$RUN/nginx.pid" ] && nginx -c "$RUN/nginx.conf" -s stop 2>/dev/null || true
  for site in "${SITES[@]}"; do
    read -r name _ <<< "$site"
    [ -f "$RUN/$name.pid" ] && { kill "$(cat "$RUN/$name.pid")" 2>/dev/null || true; rm -f "$RUN/$name.pid"; }
  done
  [ -f "$PGD/data/postmaster.pid" ] && as_postgres "$PG_BIN/pg_ctl -D $PGD/data -m fast -w stop >/dev/null" || true
}

case "${1:-}" in
  start) build; start_db; start_sites; echo "Running. Stop with: bash run.sh stop" ;;
  stop) stop ;;
  test)
    trap stop EXIT
    build; start_db; start_sites
    for t in "$ROOT"/*/Tests/*.??proj; do dotnet test "$t" -nologo; done ;;
  *) echo "usage: bash run.sh start|stop|test" >&2; exit 2 ;;
esac
