#!/usr/bin/env bash
# Creates (anew) the database named by $1 and the program's user, and loads the schema and its rows.
set -euo pipefail
cd "$(dirname "$0")"
db=${1:-modventas}
mariadb -e "DROP DATABASE IF EXISTS \`$db\`; CREATE DATABASE \`$db\` CHARACTER SET utf8mb4;
  CREATE USER IF NOT EXISTS 'ventas'@'localhost' IDENTIFIED BY 'ventas';
  CREATE USER IF NOT EXISTS 'ventas'@'127.0.0.1' IDENTIFIED BY 'ventas';
  GRANT ALL ON \`modventas%\`.* TO 'ventas'@'localhost'; GRANT ALL ON \`modventas%\`.* TO 'ventas'@'127.0.0.1';"
for f in schema.sql datos*.sql; do
  [ -f "$f" ] && mariadb "$db" < "$f"
done
true
