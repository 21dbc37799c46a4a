#!/usr/bin/env bash
# Starts the stand-ins for what this machine can't have, as root:
# - for SQL Server LocalDB, a PostgreSQL cluster on 127.0.0.1:$PGPORT (5432 by default) holding the database
#   named after the database file (db/schema.sql), which stubs/SqlClient.vb opens;
# - the registry value SQL_FILE naming that file, which the household-accounts system writes on Windows;
# - for the printer, CUPS with the PDF queue PDF as the default printer: printed pages land in ~/PDF.
# Usage: bash stubs/start.sh [database file]   (default: ~/kakeibo.mdf, so the database kakeibo)
set -euo pipefail
here=$(cd "$(dirname "$0")/.." && pwd)
file=${1:-$HOME/kakeibo.mdf}
db=$(basename "${file%.*}")
port=${PGPORT:-5432}
bin=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)
data=/var/lib/postgresql/kakeibo
pg() { runuser -u postgres -- "$@"; }

# PostgreSQL. T-SQL joins strings with +, and its GROUP BY gives rows in key order: hash aggregation is off.
if [ ! -f "$data/PG_VERSION" ]; then
  install -d -o postgres -g postgres "$data"
  pg "$bin/initdb" -D "$data" -E UTF8 --locale=C -A trust -U postgres >/dev/null
fi
if ! pg "$bin/pg_ctl" -D "$data" status >/dev/null 2>&1; then
  pg "$bin/pg_ctl" -D "$data" -l "$data/log" -w start \
    -o "-c listen_addresses=127.0.0.1 -p $port -k /tmp -c enable_hashagg=off" >/dev/null
fi
psql=(psql -h 127.0.0.1 -p "$port" -U postgres -v ON_ERROR_STOP=1 -q)
if [ -z "$("${psql[@]}" -d postgres -tAc "SELECT 1 FROM pg_database WHERE datname = '$db'")" ]; then
  "${psql[@]}" -d postgres -c "CREATE DATABASE \"$db\""
  "${psql[@]}" -d "$db" -f "$here/db/schema.sql"
  "${psql[@]}" -d "$db" -c "CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat)"
fi

# The registry value, where Mono keeps HKEY_CURRENT_USER.
key="$HOME/.mono/registry/CurrentUser/software/jalmetra/家計簿管理システム"
mkdir -p "$key"
printf '<values><value name="SQL_FILE" type="string">%s</value></values>\n' "$file" >"$key/values.xml"

# CUPS and its PDF queue.
up() { lpstat -r 2>/dev/null | grep -q 'is running'; }
up || cupsd
for _ in $(seq 50); do up && break; sleep 0.1; done
lpadmin -p PDF -v cups-pdf:/ -E -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd
lpadmin -d PDF
echo "stand-ins ready: database $db on 127.0.0.1:$port, SQL_FILE=$file, default printer PDF (~/PDF)"
