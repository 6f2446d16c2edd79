#!/usr/bin/env bash
# Builds both sample sites and serves them on 127.0.0.1:$LINEGRAPH_PORT (default 8080), with
# Debian's mono-fastcgi-server4 behind nginx:
#   http://127.0.0.1:8080/vb/WebForm1.aspx   (002_LineGraphSample11, Visual Basic)
#   http://127.0.0.1:8080/cs/WebForm1.aspx   (003_part, C#)
# The Mono server listens on the next port. Ctrl-C (or TERM) stops both servers.
set -eu
ROOT=$(cd "$(dirname "$0")" && pwd)
PORT=${LINEGRAPH_PORT:-8080}
FCGI_PORT=$((PORT + 1))
dotnet build "$ROOT/002_LineGraphSample11/src/LineGraphSample11.vbproj"
dotnet build "$ROOT/003_part/src/LineGraphSampleCS.csproj"

RUN=$(mktemp -d)
cat > "$RUN/nginx.conf" <<CONF
daemon off;
pid $RUN/nginx.pid;
error_log $RUN/error.log;
events {}
http {
    access_log off;
    client_body_temp_path $RUN/body;
    fastcgi_temp_path $RUN/fastcgi;
    proxy_temp_path $RUN/proxy;
    scgi_temp_path $RUN/scgi;
    uwsgi_temp_path $RUN/uwsgi;
    server {
        listen 127.0.0.1:$PORT;
        location / {
            fastcgi_pass 127.0.0.1:$FCGI_PORT;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF

# MONO_IOMAP lets Button2's "\XMLFile1.xml" path stand as it is written.
MONO_IOMAP=all fastcgi-mono-server4 \
    --applications="/vb:$ROOT/002_LineGraphSample11/src,/cs:$ROOT/003_part/src" \
    --socket="tcp:127.0.0.1:$FCGI_PORT" &
MONO_PID=$!
nginx -c "$RUN/nginx.conf" -p "$RUN" &
NGINX_PID=$!
trap 'kill $NGINX_PID $MONO_PID 2>/dev/null; wait; rm -rf "$RUN"' EXIT
trap 'exit 0' INT TERM
echo "Serving http://127.0.0.1:$PORT/vb/WebForm1.aspx and http://127.0.0.1:$PORT/cs/WebForm1.aspx"
wait
