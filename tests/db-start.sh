#!/usr/bin/env bash
# Starts a throwaway MariaDB server on 127.0.0.1:3306 for DatabaseTests (Debian's mariadb-server must be
# installed) and gives the tests' user cloudadmin/cloudadmin the databases cloudadmin_*. A server that
# already answers for that user is left as it is; Debian's own service, when it runs, gets the user.
set -euo pipefail
users() {
  mariadb "$@" -u root <<'SQL'
CREATE USER IF NOT EXISTS 'cloudadmin'@'127.0.0.1' IDENTIFIED BY 'cloudadmin';
CREATE USER IF NOT EXISTS 'cloudadmin'@'localhost' IDENTIFIED BY 'cloudadmin';
GRANT ALL ON `cloudadmin\_%`.* TO 'cloudadmin'@'127.0.0.1';
GRANT ALL ON `cloudadmin\_%`.* TO 'cloudadmin'@'localhost';
SQL
}
if mariadb-admin -h 127.0.0.1 -P 3306 -u cloudadmin -pcloudadmin ping >/dev/null 2>&1; then
  exit 0
fi
if mariadb-admin -u root ping >/dev/null 2>&1; then
  users
  exit 0
fi
dir=$(mktemp -d /tmp/cloudadmin-db.XXXXXX)
chown mysql:mysql "$dir"
mariadb-install-db --user=mysql --datadir="$dir/data" --auth-root-authentication-method=socket >"$dir/install.log" 2>&1
setsid mariadbd --user=mysql --datadir="$dir/data" --bind-address=127.0.0.1 --port=3306 \
  --socket="$dir/mysqld.sock" --pid-file="$dir/mysqld.pid" --skip-log-bin >"$dir/server.log" 2>&1 < /dev/null &
for _ in $(seq 1 60); do
  mariadb-admin --socket="$dir/mysqld.sock" -u root ping >/dev/null 2>&1 && break
  sleep 1
done
users --socket="$dir/mysqld.sock"
echo "MariaDB for the tests runs on 127.0.0.1:3306 (data in $dir)"
