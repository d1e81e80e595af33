#!/usr/bin/env bash
# Starts the program: PostgreSQL (database loaded anew from db/), the SQL Server stand-in,
# fastcgi-mono-server4 serving src/ and nginx in front of it on 127.0.0.1:$PORT.
# Process ids are written to .run/*.pid; ./stop.sh ends them.
set -e
cd "$(dirname "$0")"
TOP=$(pwd)
RUN=$TOP/.run
PORT=${PORT:-8080}
FCGIPORT=${FCGIPORT:-9000}
SQLPORT=${SQLPORT:-1433}
DBNAME=${DBNAME:-apunte}
LDAPPORT=${LDAPPORT:-3389}
SERVICIOSPORT=${SERVICIOSPORT:-3390}
mkdir -p "$RUN"
SLAPD_ANTERIOR=$(cat "$RUN/slapd.pid" 2>/dev/null || true)
./stop.sh >/dev/null 2>&1 || true
while [ -n "$SLAPD_ANTERIOR" ] && kill -0 "$SLAPD_ANTERIOR" 2>/dev/null; do sleep 0.2; done

# PostgreSQL
service postgresql start >/dev/null
for i in $(seq 1 30); do runuser -u postgres -- pg_isready -q && break; sleep 1; done
runuser -u postgres -- psql -q -v ON_ERROR_STOP=1 postgres <<SQL >/dev/null
SELECT pg_terminate_backend(pid) FROM pg_stat_activity WHERE datname = '$DBNAME' AND pid <> pg_backend_pid();
DROP DATABASE IF EXISTS $DBNAME;
DO \$\$ BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = 'apunte') THEN CREATE ROLE apunte LOGIN PASSWORD 'apunte'; END IF;
END \$\$;
CREATE DATABASE $DBNAME OWNER apunte;
SQL
for f in db/*.sql; do
  [ -e "$f" ] && PGPASSWORD=apunte psql -q -h 127.0.0.1 -U apunte -v ON_ERROR_STOP=1 -v LDAPPORT=$LDAPPORT -v SERVICIOSPORT=$SERVICIOSPORT -f "$f" "$DBNAME" >/dev/null
done

# SQL Server stand-in
if [ -f stubs/SqlServer/bin/SqlServer.exe ]; then
  nohup mono stubs/SqlServer/bin/SqlServer.exe $SQLPORT >"$RUN/sqlserver.log" 2>&1 &
  echo $! >"$RUN/sqlserver.pid"
fi

# LDAP directory (slapd) with the people of host/ldap/personas.ldif, and the sign-in services stand-in
rm -rf "$RUN/ldap" && mkdir -p "$RUN/ldap/datos"
sed -e "s#@DIR@#$RUN/ldap#g" -e "s#@RUN@#$RUN#g" host/ldap/slapd.conf >"$RUN/ldap/slapd.conf"
slapadd -q -f "$RUN/ldap/slapd.conf" -l host/ldap/personas.ldif
slapd -f "$RUN/ldap/slapd.conf" -h "ldap://127.0.0.1:$LDAPPORT/"
if [ -f stubs/ServiciosAcceso/bin/ServiciosAcceso.exe ]; then
  nohup mono stubs/ServiciosAcceso/bin/ServiciosAcceso.exe $SERVICIOSPORT 127.0.0.1:$LDAPPORT >"$RUN/servicios.log" 2>&1 &
  echo $! >"$RUN/servicios.pid"
fi

# ASP.NET under Mono (stubs/vbnc compiles the markup)
mkdir -p src/TmpFiles
PATH="$TOP/stubs:$PATH" MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$TOP/src" \
  /socket=tcp:127.0.0.1:$FCGIPORT /printlog=True >"$RUN/fastcgi.log" 2>&1 &
echo $! >"$RUN/fastcgi.pid"

# nginx
sed -e "s#@RUN@#$RUN#g" -e "s#@ROOT@#$TOP/src#g" -e "s#@PORT@#$PORT#g" -e "s#@FCGIPORT@#$FCGIPORT#g" \
  host/nginx.conf >"$RUN/nginx.conf"
nginx -c "$RUN/nginx.conf"

for i in $(seq 1 60); do
  [ "$(curl -s -o /dev/null -w '%{http_code}' "http://127.0.0.1:$PORT/WFVacia.aspx")" = 200 ] && break; sleep 1
done
echo "Started: http://127.0.0.1:$PORT/Default.aspx"
