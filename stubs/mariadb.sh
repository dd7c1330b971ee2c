#!/usr/bin/env bash
# Gets MariaDB ready for the x.isynet stand-in: installs mariadb-server where it is missing, starts it
# where it is not running, and loads stubs/isynet.sql (the sample database and its login).
set -e
here=$(cd "$(dirname "$0")" && pwd)
if ! command -v mariadbd >/dev/null && ! [ -x /usr/sbin/mariadbd ]; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mariadb-server >/dev/null
fi
if ! mariadb-admin ping >/dev/null 2>&1; then
  service mariadb start >/dev/null
fi
mariadb < "$here/isynet.sql"
