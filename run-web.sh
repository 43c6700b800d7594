#!/bin/bash
# Hosts an ASP.NET application folder on 127.0.0.1:PORT: fastcgi-mono-server4 (on PORT+1000)
# behind nginx. Stops both when it is stopped.
# Usage: ./run-web.sh APP_FOLDER PORT
set -e
APP=$(cd "$1" && pwd)
PORT=$2
FCGI_PORT=$((PORT + 1000))
DIR=$(mktemp -d /tmp/run-web.XXXXXX)
chmod 755 "$DIR"
cat > "$DIR/nginx.conf" <<CONF
daemon off;
worker_processes 1;
pid $DIR/nginx.pid;
error_log $DIR/error.log;
events { worker_connections 64; }
http {
	access_log off;
	client_body_temp_path $DIR/body;
	fastcgi_temp_path $DIR/fastcgi;
	proxy_temp_path $DIR/proxy;
	uwsgi_temp_path $DIR/uwsgi;
	scgi_temp_path $DIR/scgi;
	client_body_buffer_size 1m;
	client_max_body_size 10m;
	server {
		listen 127.0.0.1:$PORT;
		root $APP;
		location / {
			index MainForm.aspx;
			fastcgi_index MainForm.aspx;
			fastcgi_pass 127.0.0.1:$FCGI_PORT;
			include /etc/nginx/fastcgi_params;
			fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
			fastcgi_param PATH_INFO "";
			fastcgi_param HTTP_CONTENT_TYPE \$content_type;
			fastcgi_param HTTP_CONTENT_LENGTH \$content_length;
		}
	}
}
CONF
export MONO_IOMAP=all
fastcgi-mono-server4 /applications=/:"$APP"/ /socket=tcp:127.0.0.1:$FCGI_PORT > "$DIR/fastcgi.log" 2>&1 &
FCGI_PID=$!
nginx -c "$DIR/nginx.conf" -p "$DIR" &
NGINX_PID=$!
trap 'kill $NGINX_PID $FCGI_PID 2>/dev/null; wait; rm -rf "$DIR"' EXIT
trap 'exit 0' TERM INT
echo "Serving $APP on http://127.0.0.1:$PORT/"
wait
