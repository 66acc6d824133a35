#!/usr/bin/env bash
# Starts the bill print page at http://127.0.0.1:8080/shopaid/ShowWSPrintNew.aspx and serves it until stopped:
# PostgreSQL (started if it isn't running), the role and database (created with the schema from db/ when missing),
# the build, fastcgi-mono-server4 and nginx. Stopping it (Ctrl-C or a signal) ends what it started.
set -euo pipefail
cd "$(dirname "$0")"
root=$PWD
run=$root/.run
mkdir -p "$run/tmp"
pids=()
pg_started=
stop() {
    [ ${#pids[@]} -eq 0 ] || kill "${pids[@]}" 2>/dev/null || true
    wait || true
    [ -z "$pg_started" ] || pg_ctlcluster "$pg_started" main stop || true
}
trap stop EXIT
trap 'exit 0' INT TERM

if ! pg_isready -q -h 127.0.0.1; then
    pg_started=$(ls /etc/postgresql | sort -n | tail -1)
    pg_ctlcluster "$pg_started" main start
fi
admin() { runuser -u postgres -- psql -qtAX -v ON_ERROR_STOP=1 "$@"; }
if [ -z "$(admin -c "SELECT 1 FROM pg_roles WHERE rolname = 'fennoren_bill'")" ]; then
    admin -c "CREATE ROLE fennoren_bill LOGIN PASSWORD 'fennoren_bill'"
fi
if [ -z "$(admin -c "SELECT 1 FROM pg_database WHERE datname = 'fennoren_bill'")" ]; then
    admin -c "CREATE DATABASE fennoren_bill OWNER fennoren_bill"
    PGPASSWORD=fennoren_bill psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U fennoren_bill -d fennoren_bill -f db/schema.sql
fi

dotnet build src/FennorenBillTransaction.vbproj -nologo -v q

fastcgi-mono-server4 /applications=/shopaid:"$root/src/" /socket=tcp:127.0.0.1:9000 &
pids+=($!)
nginx -p "$run/" -c "$root/nginx.conf" &
pids+=($!)
echo "Serving http://127.0.0.1:8080/shopaid/ShowWSPrintNew.aspx"
wait -n "${pids[@]}"
