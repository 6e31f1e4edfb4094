#!/usr/bin/env bash
# Stops what start.sh (and the database script) started, by PID.
top=$(cd "$(dirname "$0")" && pwd)
for f in nginx/nginx.pid fastcgi.pid mail.pid db.pid; do
  [ -f "$top/.run/$f" ] && kill "$(cat "$top/.run/$f")" 2>/dev/null && rm -f "$top/.run/$f"
done
exit 0
