#!/bin/bash
# Installs what is missing (Mono, PostgreSQL), starts PostgreSQL, creates the database
# "cuestionario" from ClassBusiness/schema.sql, builds the solution and runs the tests.
set -euo pipefail
cd "$(dirname "$0")"

need=()
command -v mono >/dev/null || need+=(mono-devel)
[ -f /usr/lib/mono/4.5/System.Web.dll ] || need+=(libmono-system-web4.0-cil)
[ -x /usr/lib/postgresql/15/bin/postgres ] || need+=(postgresql)
if [ ${#need[@]} -gt 0 ]; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y "${need[@]}"
fi

pg_lsclusters -h | grep -q online || pg_ctlcluster 15 main start
su postgres -c "psql -q -v ON_ERROR_STOP=1" <<'SQL'
DROP DATABASE IF EXISTS cuestionario;
DROP ROLE IF EXISTS cuestionario;
CREATE ROLE cuestionario LOGIN PASSWORD 'cuestionario';
CREATE DATABASE cuestionario OWNER cuestionario;
SQL
PGPASSWORD=cuestionario psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U cuestionario -d cuestionario -f ClassBusiness/schema.sql

dotnet test ClassFunction.CustomHtmlControls.slnx
