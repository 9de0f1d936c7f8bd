#!/usr/bin/env bash
# Sets up this machine for Rep1: installs the Debian packages it lacks (mono-complete,
# mariadb-server, xvfb), starts MariaDB, makes the database rep1 and its user, and loads db/.
set -euo pipefail
cd "$(dirname "$0")"
sudo=$([ "$(id -u)" = 0 ] || echo sudo)
need=()
for p in mono-complete mariadb-server xvfb; do dpkg -s "$p" >/dev/null 2>&1 || need+=("$p"); done
if [ ${#need[@]} -gt 0 ]; then
  $sudo apt-get update -q
  $sudo env DEBIAN_FRONTEND=noninteractive apt-get install -y -q "${need[@]}"
fi
$sudo mysqladmin ping >/dev/null 2>&1 || $sudo service mariadb start
$sudo mysql -e "CREATE DATABASE IF NOT EXISTS rep1; CREATE USER IF NOT EXISTS 'rep1'@'localhost' IDENTIFIED BY 'rep1'; GRANT ALL ON rep1.* TO 'rep1'@'localhost';"
$sudo mysql rep1 < schema.sql
$sudo mysql rep1 < data.sql
