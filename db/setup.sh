#!/bin/bash
# The database of this machine: MariaDB stands in for the SQL Anywhere server. Configures and
# starts the installed MariaDB (see .ci/run for the packages), creates the databases quadalin and
# domtronic with db/schema.sql, the SQL Anywhere user list sys.sysuserperms, the first els5 user
# and the ODBC DSN ELSSRV-els5 that els5.ini names, and has System.Data.Odbc load the SQL Anywhere
# stand-in stubs/odbc/bin/libodbc32.so (built by stubs/odbc/odbc32.targets). Run as root; quick once
# all is there.
set -e
cd "$(dirname "$0")"
DSNS="ELSSRV-els5:quadalin els5db-els5:quadalin ELSSRV-evt5:evt5"   # ELSSRV-evt5: the archive of evt5-export
FIRST_USER=ADMIN          # els5 upper-cases the name typed at its login
FIRST_PWD=els5admin

# Server settings. MariaDB takes lower_case_table_names=1 on a data dir made without it, as long
# as no table there has upper-case letters in its name, so a fresh install needs no re-init.
CNF=/etc/mysql/mariadb.conf.d/90-els5.cnf
WANT=$'[mysqld]\nlower_case_table_names=1\ntransaction-isolation=READ-COMMITTED'
if [ "$(cat $CNF 2>/dev/null)" != "$WANT" ]; then
  echo "$WANT" > $CNF
  mariadb-admin ping --silent >/dev/null 2>&1 && /etc/init.d/mariadb stop >/dev/null
fi
mariadb-admin ping --silent >/dev/null 2>&1 || /etc/init.d/mariadb start >/dev/null
[ "$(mariadb -N -e 'select @@lower_case_table_names')" = 1 ] || { echo "lower_case_table_names is not 1" >&2; exit 1; }

mariadb <<SQL
CREATE DATABASE IF NOT EXISTS quadalin;
CREATE DATABASE IF NOT EXISTS domtronic;
CREATE DATABASE IF NOT EXISTS sys;
CREATE DATABASE IF NOT EXISTS evt5 CHARACTER SET utf8mb4;
-- SQL Anywhere's user list as the callers read it: DBA is a login that may grant on.
CREATE OR REPLACE VIEW sys.sysuserperms AS
  SELECT User AS user_name, IF(Grant_priv = 'Y', 'Y', 'N') AS dbaauth, 'N' AS user_group
  FROM mysql.user WHERE Host = '%';
GRANT SELECT ON sys.sysuserperms TO PUBLIC;
CREATE USER IF NOT EXISTS '$FIRST_USER'@'%' IDENTIFIED BY '$FIRST_PWD';
GRANT ALL PRIVILEGES ON *.* TO '$FIRST_USER'@'%' WITH GRANT OPTION;
-- The login of ConnectAsQuadalin (034 DATABASE, linked into the tools): appadmin, with the
-- password that its empty credential bytes give, the empty one; the system administrator, who
-- creates the program users (userF: grant connect, grant DBA).
CREATE USER IF NOT EXISTS 'appadmin'@'%' IDENTIFIED BY '';
-- (also the archives evt5_<file> of renamed full archive files, 032's DATABASE.FollowArchiveFile)
GRANT ALL PRIVILEGES ON *.* TO 'appadmin'@'%' WITH GRANT OPTION;
-- The login of 004_els5line's ConnectAsELSline: elsline, with its empty credential bytes' password.
CREATE USER IF NOT EXISTS 'elsline'@'%' IDENTIFIED BY ''; GRANT ALL PRIVILEGES ON quadalin.* TO 'elsline'@'%';
SQL

mariadb < schema.sql
# The first user's program user row, as els5's Config > users makes it for the logged-in DBA who
# has none (USER1.Get_User_Desc: all 60 rights 'O', the description of ten dots, his mandant 0);
# els5-temprechte and evt5-export look their user up there.
mariadb -e "INSERT INTO quadalin.users SELECT (SELECT IFNULL(MAX(UserNr), 0) + 1 FROM quadalin.users),
  '$FIRST_USER', '..........', REPEAT('O', 60), NOW(), '$FIRST_USER', 0 FROM DUAL
  WHERE NOT EXISTS (SELECT 1 FROM quadalin.users WHERE user_name = '$FIRST_USER');"
mariadb evt5 < evt5.sql   # the event archive of evt5-export, from its template evt5.db0

DRIVER=$(grep -o '^\[MariaDB[^]]*\]' /etc/odbcinst.ini | head -1 | tr -d '[]')
# The DSNs and their databases: els5.ini's ELSSRV, 005_belbeza's default server els5db, and
# 042_PELSAZO's ELS (srv in pelsazo.ini) and ITT databases.
for x in $DSNS srv-els4:quadalin itt4db-itt4:domtronic; do
  grep -q "^\[${x%:*}\]" /etc/odbc.ini 2>/dev/null || printf '\n[%s]\nDriver=%s\nSERVER=localhost\nDATABASE=%s\nCHARSET=latin1\n' "${x%:*}" "$DRIVER" "${x#*:}" >> /etc/odbc.ini
done
# Its logins (042's login functions name them; their passwords are not known, so none is set here).
mariadb -e "CREATE USER IF NOT EXISTS 'quadalin'@'%'; CREATE USER IF NOT EXISTS 'DOMITTDBA'@'%';
  GRANT ALL ON quadalin.* TO 'quadalin'@'%', 'DOMITTDBA'@'%'; GRANT ALL ON domtronic.* TO 'quadalin'@'%', 'DOMITTDBA'@'%';"

# System.Data.Odbc (005_belbeza, 042_PELSAZO, 004_els5line) goes through the SQL Anywhere stand-in
# too: Mono reads this config for System.Data alone, and its P/Invokes name libodbc.so.2.
mkdir -p /etc/mono/assemblies/System.Data
printf '<configuration>\n  <dllmap dll="libodbc.so.2" target="%s/bin/libodbc32.so" />\n</configuration>\n' \
  "$(cd ../stubs/odbc && pwd)" > /etc/mono/assemblies/System.Data/System.Data.config

# Windows' Notepad and WordPad, which the parts start by bare name: the stand-in stubs/notepad (built
# by the build) on the PATH under each name they use (Mono looks in the current folder and the PATH
# only, and tells case apart).
for x in Notepad.exe notepad.exe NOTEPAD.EXE write.exe; do
  ln -sf "$(cd ../stubs/notepad && pwd)/bin/Debug/net48/notepad.exe" /usr/local/bin/$x
done
