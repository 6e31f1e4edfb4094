#!/usr/bin/env bash
# Starts the whole program: the database stand-in, the mail sink on 127.0.0.1:2525 and the host (nginx in front
# of fastcgi-mono-server4, the stand-in for IIS) serving src/ on 127.0.0.1:8080. Stop it with: bash stop.sh
set -euo pipefail
top=$(cd "$(dirname "$0")" && pwd)
run=$(mkdir -p "$top/.run" && cd "$top/.run" && pwd)
need=""
for p in mono-complete mono-fastcgi-server4 nginx-light mariadb-server python3-aiosmtpd; do
  dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"
done
[ -z "$need" ] || { apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y $need; }
dotnet build "$top/src/MelleLio.WsHelpDesk.vbproj" -nologo -v q
bash "$top/stubs/db/start.sh"
if ! (exec 3<>/dev/tcp/127.0.0.1/2525) 2>/dev/null; then
  nohup /usr/bin/python3 -u -m aiosmtpd -n -l 127.0.0.1:2525 >"$run/mail.log" 2>&1 & echo $! >"$run/mail.pid"
  for _ in $(seq 30); do (exec 3<>/dev/tcp/127.0.0.1/2525) 2>/dev/null && break; sleep 1; done
fi
if ! (exec 3<>/dev/tcp/127.0.0.1/9000) 2>/dev/null; then
  MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$top/src" /socket=tcp:127.0.0.1:9000 \
    >"$run/fastcgi.log" 2>&1 & echo $! >"$run/fastcgi.pid"
fi
mkdir -p "$run/nginx"
cat >"$run/nginx/nginx.conf" <<CONF
pid $run/nginx/nginx.pid;
error_log $run/nginx/error.log;
events {}
http {
  access_log $run/nginx/access.log;
  client_body_temp_path $run/nginx/body;
  fastcgi_temp_path $run/nginx/fastcgi;
  proxy_temp_path $run/nginx/proxy;
  uwsgi_temp_path $run/nginx/uwsgi;
  scgi_temp_path $run/nginx/scgi;
  server {
    listen 127.0.0.1:8080;
    root $top/src;
    location / {
      fastcgi_pass 127.0.0.1:9000;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
[ -f "$run/nginx/nginx.pid" ] && kill -0 "$(cat "$run/nginx/nginx.pid")" 2>/dev/null || nginx -c "$run/nginx/nginx.conf"
for _ in $(seq 30); do (exec 3<>/dev/tcp/127.0.0.1/9000) 2>/dev/null && break; sleep 1; done
for s in Service1 Authentication Client FDAccountOpening FundTransfer Request AppGlobal; do
  [ -f "$top/src/$s.svc" ] && echo "http://127.0.0.1:8080/$s.svc"
done
