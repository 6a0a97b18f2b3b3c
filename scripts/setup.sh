#!/usr/bin/env bash
# Readies this machine for the programs and their tests; safe to run twice.
# Debian packages, MariaDB's ODBC driver under the name the code uses, MariaDB with the programs' user,
# the settings file %ProgramData%\tellatra\server.dll (an SQLite database standing in for the Jet file)
# and the schema under db/.
set -euo pipefail
cd "$(dirname "$0")/.."
packages="mono-complete xvfb xauth mariadb-server odbc-mariadb unixodbc libsqliteodbc sqlite3 python3-aiosmtpd openssl ca-certificates-mono faketime"
if ! dpkg -s $packages >/dev/null 2>&1; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $packages >/dev/null
fi
if ! grep -q '^\[mysql odbc 8.0 unicode driver\]' /etc/odbcinst.ini; then
  printf '\n[mysql odbc 8.0 unicode driver]\nDescription=MariaDB Connector/ODBC\nDriver=%s\n' \
    "$(dpkg -L odbc-mariadb | grep '/libmaodbc.so$' | head -1)" >> /etc/odbcinst.ini
fi
# Table names are case-insensitive and a wide table's row size is checked as MySQL does, as on the Windows servers
# the code was written for (MariaDB's strict InnoDB check refuses 012's own ALTERs of cliente).
cnf='[mysqld]\nlower_case_table_names=1\ninnodb_strict_mode=0\n'
if [ "$(cat /etc/mysql/mariadb.conf.d/99-tellatra.cnf 2>/dev/null)" != "$(printf "$cnf")" ]; then
  printf "$cnf" > /etc/mysql/mariadb.conf.d/99-tellatra.cnf
  service mariadb stop >/dev/null 2>&1 || true
fi
mysqladmin ping >/dev/null 2>&1 || service mariadb start >/dev/null
mysql -e "CREATE USER IF NOT EXISTS 'tellatra'@'localhost' IDENTIFIED BY 'tellatra';
          CREATE USER IF NOT EXISTS 'tellatra'@'%' IDENTIFIED BY 'tellatra';
          GRANT ALL ON *.* TO 'tellatra'@'localhost'; GRANT ALL ON *.* TO 'tellatra'@'%';"
for f in db/*.sql; do mysql < "$f"; done
settings=/usr/share/tellatra/server.dll
mkdir -p /usr/share/tellatra
sqlite3 "$settings" "CREATE TABLE IF NOT EXISTS serv_com (campo_srv VARCHAR(255), campo_port VARCHAR(255),
  campo_usr VARCHAR(255), campo_psw VARCHAR(255), lenguaje VARCHAR(255), replica VARCHAR(10), serie_esclavo VARCHAR(255), justphone VARCHAR(10));
  INSERT INTO serv_com (campo_srv, campo_port, campo_usr, campo_psw, lenguaje, replica, serie_esclavo) SELECT '127.0.0.1', '3306', 'tellatra', 'tellatra', 'Español', 'False', ''
  WHERE NOT EXISTS (SELECT 1 FROM serv_com);"
cp 012_Tellatra/sounds/s*.wav /usr/share/tellatra/
# Mono's file dialogs open in the user's Desktop folder and refuse every name while it is missing.
mkdir -p "$HOME/Desktop"
# 001 saves the zone cameras' snapshots in %SystemDrive%/sitios/tellatra/images (the system drive is / here).
mkdir -p /sitios/tellatra/images
# 012 starts the GPS map program from %ProgramData%\tellatra.
for f in Rastreador_GPS_Gmap_Tellatra.exe Rastreador_GPS_Gmap_Tellatra.exe.config ADODB.dll GMap.NET.WindowsForms.dll System.Resources.Extensions.dll \
  System.Memory.dll System.Buffers.dll System.Runtime.CompilerServices.Unsafe.dll System.Numerics.Vectors.dll; do
  ln -sf "$(pwd)/bin/$f" /usr/share/tellatra/
done
# The certificate of the SMTP stand-in (stubs/Smtp), trusted by Mono through the system store.
if [ ! -f /etc/tellatra/smtp-cert.pem ]; then
  mkdir -p /etc/tellatra
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=127.0.0.1" \
    -addext "subjectAltName=IP:127.0.0.1,DNS:127.0.0.1,DNS:localhost" -addext "basicConstraints=critical,CA:TRUE" \
    -keyout /etc/tellatra/smtp-key.pem -out /etc/tellatra/smtp-cert.pem 2>/dev/null
  cp /etc/tellatra/smtp-cert.pem /usr/local/share/ca-certificates/tellatra-smtp.crt
  update-ca-certificates >/dev/null
fi
