#!/usr/bin/env bash
# Starts a site with the stand-ins it needs, in the foreground; Ctrl-C stops all it started.
#   bash run.sh cs     C# site      http://127.0.0.1:8080/AtomLoad.aspx
#   bash run.sh vb     VB site      http://127.0.0.1:8081/AtomLoad.aspx
#   bash run.sh stubs  only the stand-ins: feed host on 127.0.0.1:8082, SQL Server on 127.0.0.1:1433
# nginx fronts fastcgi-mono-server4 (one FastCGI application per site root, on 127.0.0.1:9080 or
# 9081) and serves the feed host.
set -euo pipefail
ROOT=$(cd "$(dirname "$0")" && pwd)
case "${1:-}" in
  cs) SITE="$ROOT/SamplesAtom"; PROJECT="$SITE/SamplesAtom.csproj"; PORT=8080; FASTCGI=9080 ;;
  vb) SITE="$ROOT/SamplesSamplesAtom"; PROJECT="$SITE/SamplesSamplesAtom.vbproj"; PORT=8081; FASTCGI=9081 ;;
  stubs) SITE=""; PROJECT="" ;;
  *) echo "usage: bash run.sh cs|vb|stubs" >&2; exit 2 ;;
esac
RUN=$(mktemp -d)
PIDS=()
cleanup() {
  for pid in "${PIDS[@]}"; do kill "$pid" 2>/dev/null || true; done
  [ -f "$RUN/nginx.pid" ] && kill "$(cat "$RUN/nginx.pid")" 2>/dev/null || true
  rm -rf "$RUN"
}
trap cleanup EXIT
trap 'exit 0' INT TERM

dotnet build -nologo -v q "$ROOT/stubs/SqlServer/SqlServerStub.csproj" >/dev/null
[ -n "$PROJECT" ] && dotnet build -nologo -v q "$PROJECT" >/dev/null

sed "s#@ROOT@#$ROOT#g" "$ROOT/stubs/feedhost.nginx.conf" > "$RUN/feedhost.conf"
SITE_SERVER=""
if [ -n "$SITE" ]; then
  SITE_SERVER="server {
    listen 127.0.0.1:$PORT;
    root $SITE;
    index AtomLoad.aspx;
    location / {
      fastcgi_pass 127.0.0.1:$FASTCGI;
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO \"\";
    }
  }"
fi
cat > "$RUN/nginx.conf" <<CONF
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events {}
http {
  access_log off;
  client_body_temp_path $RUN/body;
  fastcgi_temp_path $RUN/fastcgi;
  proxy_temp_path $RUN/proxy;
  $SITE_SERVER
  include $RUN/feedhost.conf;
}
CONF
nginx -c "$RUN/nginx.conf" -p "$RUN"
mono "$ROOT/stubs/SqlServer/bin/SqlServerStub.exe" "$ROOT/stubs/SqlServer/feeds.sql" &
PIDS+=($!)
if [ -n "$SITE" ]; then
  echo "Site on http://127.0.0.1:$PORT/AtomLoad.aspx (feed host on 8082, SQL Server stand-in on 1433); Ctrl-C stops."
  MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$SITE" /socket=tcp:127.0.0.1:$FASTCGI &
else
  echo "Feed host on http://127.0.0.1:8082/, SQL Server stand-in on 127.0.0.1:1433; Ctrl-C stops."
  sleep infinity &
fi
PIDS+=($!)
wait
