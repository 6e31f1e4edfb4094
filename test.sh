#!/usr/bin/env bash
# Builds and runs all tests: installs what is missing, starts the database stand-in and the mail sink.
set -euo pipefail
top=$(cd "$(dirname "$0")" && pwd)
run=$(mkdir -p "$top/.run" && cd "$top/.run" && pwd)
need=""
for p in mono-complete mariadb-server python3-aiosmtpd; do
  dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"
done
[ -z "$need" ] || { apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y $need; }
bash "$top/stubs/db/start.sh"
if ! (exec 3<>/dev/tcp/127.0.0.1/2525) 2>/dev/null; then
  nohup /usr/bin/python3 -u -m aiosmtpd -n -l 127.0.0.1:2525 >"$run/mail.log" 2>&1 & echo $! >"$run/mail.pid"
  for _ in $(seq 30); do (exec 3<>/dev/tcp/127.0.0.1/2525) 2>/dev/null && break; sleep 1; done
fi
MONO_IOMAP=all dotnet test "$top/tests/MelleLio.WsHelpDesk.Tests.vbproj"
