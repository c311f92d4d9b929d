#!/usr/bin/env bash
# Starts the web site: MariaDB (unless running), fastcgi-mono-server4 on the site root
# 003_ASP/src and nginx in front of it, all on 127.0.0.1. Open http://127.0.0.1:$SITE_PORT/
# (default 8080). Builds the site first. Stop with ./start-site.sh stop.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
SITE_PORT=${SITE_PORT:-8080}
FCGI_PORT=${FCGI_PORT:-9000}
run=${SITE_RUN:-/tmp/backend-site}
stop() {
  [ -f "$run/nginx.pid" ] && kill "$(cat "$run/nginx.pid")" 2>/dev/null || true
  [ -f "$run/fastcgi.pid" ] && kill "$(cat "$run/fastcgi.pid")" 2>/dev/null || true
  rm -f "$run/nginx.pid" "$run/fastcgi.pid"
}
stop
[ "${1:-}" = stop ] && exit 0
"$here/start-mariadb.sh"
for project in App.vbproj Web.csproj; do dotnet build "$here/003_ASP/src/$project" -v q -nologo >/dev/null || exit 1; done
mkdir -p "$run"
sed -e "s|__RUN__|$run|g" -e "s|__PORT__|$SITE_PORT|g" -e "s|__FCGI_PORT__|$FCGI_PORT|g" \
    -e "s|__ROOT__|$here/003_ASP/src|g" "$here/site/nginx.conf" > "$run/nginx.conf"
cd "$here/003_ASP/src"
# 013's modules write to C:\log.txt and C:\refreshlog.txt; with MONO_IOMAP these are C:/... under
# the working directory, so the folder "C:" must be there.
mkdir -p "C:"
MONO_IOMAP=all MONO_THREADS_PER_CPU=50 nohup fastcgi-mono-server4 /applications=/:"$here/003_ASP/src" \
  /socket=tcp:127.0.0.1:$FCGI_PORT > "$run/fastcgi.log" 2>&1 &
echo $! > "$run/fastcgi.pid"
nginx -c "$run/nginx.conf"
for i in $(seq 120); do
  curl -sf -o /dev/null "http://127.0.0.1:$SITE_PORT/LogOut.aspx" && { echo "http://127.0.0.1:$SITE_PORT/"; exit 0; }
  sleep 1
done
echo "The site did not answer; see $run/fastcgi.log" >&2; exit 1
