#!/usr/bin/env bash
# build                 build the site, the control library and the stubs into 001_ValdeVex/src/bin
# start [PORT]          build if needed, then serve the site on 127.0.0.1:PORT (default 8080)
#                       with the local SMTP server on 127.0.0.1:25
# example [PORT]        serve the NitroScroll example on 127.0.0.1:PORT (default 8090)
# check                 build everything and run every test assembly
# serve DIR PORT        serve the ASP.NET folder DIR on 127.0.0.1:PORT (nginx + fastcgi-mono-server4)
set -eu
root=$(cd "$(dirname "$0")" && pwd)
site="$root/001_ValdeVex/src"
pids=()

build() {
  dotnet build "$site/ValdeVex.vbproj" -nologo -v q
}

free_port() {
  python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1", 0)); print(s.getsockname()[1])'
}

serve() {
  local dir port fcgi tmp
  dir=$(cd "$1" && pwd); port=$2; fcgi=$(free_port)
  tmp=$(mktemp -d)
  trap 'kill "${pids[@]}" 2>/dev/null; wait; rm -rf "$tmp"' EXIT
  trap 'exit 0' INT TERM
  cat > "$tmp/nginx.conf" <<EOF
daemon off;
pid $tmp/nginx.pid;
error_log $tmp/error.log;
events {}
http {
  access_log off;
  client_body_temp_path $tmp;
  fastcgi_temp_path $tmp;
  proxy_temp_path $tmp;
  uwsgi_temp_path $tmp;
  scgi_temp_path $tmp;
  server {
    listen 127.0.0.1:$port;
    root $dir;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_index default.aspx;
      fastcgi_pass 127.0.0.1:$fcgi;
    }
  }
}
EOF
  fastcgi-mono-server4 /applications=/:"$dir" /socket=tcp:127.0.0.1:"$fcgi" > "$tmp/fastcgi.log" 2>&1 &
  pids+=($!)
  nginx -c "$tmp/nginx.conf" -p "$tmp" > "$tmp/nginx.log" 2>&1 &
  pids+=($!)
  # stop when whoever started this (a shell, a test run) is gone
  local parent=$PPID
  (while kill -0 "$parent" 2>/dev/null; do sleep 2; done; kill $$) &
  pids+=($!)
  wait
}

case "${1:-}" in
  build) build ;;
  start)
    port=${2:-8080}
    [ -f "$site/bin/ValdeVex.dll" ] || build
    /usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:25 &
    pids+=($!)
    echo "Open http://127.0.0.1:$port/ (Ctrl+C stops it)"
    serve "$site" "$port" ;;
  example)
    dotnet build "$root/002_MelbeTiaServerControls/src/MelbeTia.ServerControls.csproj" -nologo -v q \
      -o "$root/002_MelbeTiaServerControls/example/bin"
    echo "Open http://127.0.0.1:${2:-8090}/ (Ctrl+C stops it)"
    serve "$root/002_MelbeTiaServerControls/example" "${2:-8090}" ;;
  check)
    build
    status=0
    for p in "$root"/*/tests/*.*proj; do
      dotnet build "$p" -nologo -v q -o "$(dirname "$p")/bin/out"
      mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe \
        "$(dirname "$p")/bin/out/$(basename "${p%.*}").dll" || status=1
    done
    exit $status ;;
  serve) serve "$2" "$3" ;;
  *) sed -n '2,8p' "$0"; exit 2 ;;
esac
