#!/bin/bash
# Serves the example page: installs what is missing, builds the site into bin/, starts
# PostgreSQL, creates the database "ejemplo" anew from ../ClassBusiness/schema.sql and
# ejemplo.sql, then starts Mono's FastCGI server on 127.0.0.1:9000 behind nginx on
# 127.0.0.1:8080 and prints the page's address.  "bash example/run.sh stop" stops both.
set -euo pipefail
cd "$(dirname "$0")"
SITE=$(pwd)
RUN=$SITE/obj/host

stop() {
    pkill -f "fastcgi-mono-server4.exe /applications=/:$SITE/" 2>/dev/null || true
    [ -f "$RUN/nginx.pid" ] && nginx -c "$RUN/nginx.conf" -s stop 2>/dev/null || true
    sleep 1
}
if [ "${1:-}" = stop ]; then stop; exit 0; fi

need=()
command -v mono >/dev/null || need+=(mono-devel)
[ -f /usr/lib/mono/4.5/System.Web.dll ] || need+=(libmono-system-web4.0-cil)
command -v fastcgi-mono-server4 >/dev/null || need+=(mono-fastcgi-server4)
command -v nginx >/dev/null || need+=(nginx-light)
[ -x /usr/lib/postgresql/15/bin/postgres ] || need+=(postgresql)
if [ ${#need[@]} -gt 0 ]; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y "${need[@]}"
fi

dotnet build Ejemplo.vbproj

pg_lsclusters -h | grep -q online || pg_ctlcluster 15 main start
su postgres -c "psql -q -v ON_ERROR_STOP=1" <<'SQL'
DROP DATABASE IF EXISTS ejemplo;
DROP ROLE IF EXISTS ejemplo;
CREATE ROLE ejemplo LOGIN PASSWORD 'ejemplo';
CREATE DATABASE ejemplo OWNER ejemplo;
SQL
for f in ../ClassBusiness/schema.sql ejemplo.sql; do
    PGPASSWORD=ejemplo psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U ejemplo -d ejemplo -f "$f"
done

stop
mkdir -p "$RUN"
cat > "$RUN/nginx.conf" <<CONF
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events {}
http {
    access_log $RUN/nginx-access.log;
    server {
        listen 127.0.0.1:8080;
        root $SITE;
        location / {
            fastcgi_pass 127.0.0.1:9000;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF
nohup fastcgi-mono-server4 /applications=/:$SITE/ /socket=tcp:127.0.0.1:9000 > "$RUN/fastcgi.log" 2>&1 &
nginx -c "$RUN/nginx.conf"

URL="http://127.0.0.1:8080/Default.aspx?IdCabecera=1&modo=EdicionEnable"
for i in $(seq 60); do
    curl -s -o /dev/null -f "$URL" && break
    sleep 1
done
echo "The example page: $URL"
