#!/usr/bin/env bash
# Creates the database and its login on the local MariaDB, applies Schema.sql, and writes the
# site's Settings.txt for them. Run as root (MariaDB's root signs in through its unix socket).
# Settings: DB_NAME, DB_USER, DB_PASSWORD.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
DB_NAME=${DB_NAME:-etimetracklite}
DB_USER=${DB_USER:-etimetrack}
DB_PASSWORD=${DB_PASSWORD:-etimetrack}
mysql -u root <<SQL
CREATE DATABASE IF NOT EXISTS \`$DB_NAME\` CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS '$DB_USER'@'localhost' IDENTIFIED BY '$DB_PASSWORD';
CREATE USER IF NOT EXISTS '$DB_USER'@'127.0.0.1' IDENTIFIED BY '$DB_PASSWORD';
GRANT ALL PRIVILEGES ON *.* TO '$DB_USER'@'localhost';
GRANT ALL PRIVILEGES ON *.* TO '$DB_USER'@'127.0.0.1';
FLUSH PRIVILEGES;
SQL
mysql -u root "$DB_NAME" < "$here/Schema.sql"
printf '%s\n' "Provider=MS SQL Server" "Server=127.0.0.1" "DataSource=$DB_NAME" \
  "Authentication=Sql Server Authentication" "IsPasswordProtected=False" "User=$DB_USER" \
  "Password=$DB_PASSWORD" "Port=" "Service=" > "$here/../003_ASP/src/Settings.txt"
