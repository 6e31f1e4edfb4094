#!/usr/bin/env bash
# Stand-in for SQL Server: a private MariaDB on 127.0.0.1:3307 holding database `dbo`, with the schema, the
# stored procedures and the reference rows of this folder loaded. A second run leaves the data as it is.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
run=$(mkdir -p "$here/../../.run" && cd "$here/../../.run" && pwd)
data=$run/db
command -v mariadbd >/dev/null || { apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y mariadb-server; }
if [ ! -d "$data/mysql" ]; then
  mariadb-install-db --no-defaults --user=root --datadir="$data" --auth-root-authentication-method=normal \
    --skip-test-db --lower-case-table-names=1 >"$run/db-install.log"
fi
sql() { mariadb --no-defaults -uroot --socket="$data/s.sock" "$@"; }
if ! sql -e 'SELECT 1' >/dev/null 2>&1; then
  mariadbd --no-defaults --user=root --datadir="$data" --socket="$data/s.sock" --port=3307 --bind-address=127.0.0.1 \
    --skip-name-resolve --lower-case-table-names=1 --pid-file="$run/db.pid" --log-error="$run/db.err" \
    --sql-mode=STRICT_TRANS_TABLES,ERROR_FOR_DIVISION_BY_ZERO,NO_AUTO_CREATE_USER,NO_ENGINE_SUBSTITUTION,NO_BACKSLASH_ESCAPES \
    >/dev/null 2>&1 &
  for _ in $(seq 60); do sql -e 'SELECT 1' >/dev/null 2>&1 && break; sleep 1; done
fi
sql -e "CREATE DATABASE IF NOT EXISTS dbo; CREATE USER IF NOT EXISTS 'helpdesk'@'127.0.0.1' IDENTIFIED BY 'helpdesk';
        GRANT ALL ON dbo.* TO 'helpdesk'@'127.0.0.1';"
# the shared tables first, then each service area's tables, procedures and rows, then the shared rows
for f in "$here"/schema.sql $(ls "$here"/*.sql | grep -v -e '/schema.sql$' -e '/data.sql$') "$here"/data.sql; do
  sql dbo < "$f"
done
echo "database: 127.0.0.1:3307 (dbo)"
