#!/bin/bash
# Another ELS database server of this machine for els5import. Its source and destination are two
# ELS databases, each with the schema quadalin, so each needs a MariaDB server of its own: this
# starts one (once) on port PORT with its own data folder, builds the ELS database there with
# db/setup.sh, adds SQL Anywhere's column list sys.syscolumns that els5import reads, and the ODBC
# DSN NAME for it. Run as root:  bash 029_els5import/mariadb2.sh NAME PORT
set -e
DSN=$1; PORT=$2
[ -n "$DSN" ] && [ -n "$PORT" ] || { echo "usage: $0 DSN PORT" >&2; exit 1; }
cd "$(dirname "$0")/.."
DIR=/var/lib/els5-$PORT
SOCK=/run/mysqld/mysqld-$PORT.sock
# the MariaDB clients (also those of db/setup.sh) read $MYSQL_HOME/my.cnf last: they reach this server
mkdir -p $DIR && printf '[client-server]\nsocket=%s\n' $SOCK > $DIR/my.cnf
export MYSQL_HOME=$DIR
if ! mariadb-admin ping --silent >/dev/null 2>&1; then
  mkdir -p /run/mysqld && chown mysql: /run/mysqld
  [ -d $DIR/data/mysql ] || mariadb-install-db --no-defaults --user=mysql --datadir=$DIR/data >/dev/null
  mariadbd --no-defaults --user=mysql --datadir=$DIR/data --port=$PORT --socket=$SOCK \
    --pid-file=$DIR/data/mariadbd.pid --lower-case-table-names=1 --transaction-isolation=READ-COMMITTED >$DIR/mariadbd.log 2>&1 &
  for i in $(seq 50); do mariadb-admin ping --silent >/dev/null 2>&1 && break; sleep 0.2; done
  # a new data folder has anonymous logins, which would take the place of ADMIN@'%' on this host
  mariadb -e "DELETE FROM mysql.user WHERE User=''; FLUSH PRIVILEGES"
fi
bash db/setup.sh
mariadb <<'SQL'
CREATE OR REPLACE VIEW sys.syscolumns AS
  SELECT table_schema AS creator, table_name AS tname, column_name AS cname,
         IF(is_nullable = 'YES', 'Y', 'N') AS nulls, data_type AS coltype,
         LEAST(COALESCE(character_maximum_length, 32), 8192) AS length, ordinal_position AS colno
  FROM information_schema.columns;
GRANT SELECT ON sys.syscolumns TO PUBLIC;
SQL
DRIVER=$(grep -o '^\[MariaDB[^]]*\]' /etc/odbcinst.ini | head -1 | tr -d '[]')
if ! grep -q "^\[$DSN\]" /etc/odbc.ini 2>/dev/null; then
  printf '\n[%s]\nDriver=%s\nSERVER=127.0.0.1\nPORT=%s\nDATABASE=quadalin\nCHARSET=latin1\n' "$DSN" "$DRIVER" "$PORT" >> /etc/odbc.ini
fi
