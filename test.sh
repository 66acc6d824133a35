#!/usr/bin/env bash
# Builds, starts the page as start.sh does, loads the test data (tests/testdata.sql) and runs the tests against it;
# ends what it started, and fails when a test fails.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build tests/FennorenBillTransaction.Tests.vbproj -nologo -v q
./start.sh &
served=$!
trap 'kill $served 2>/dev/null || true; wait $served || true' EXIT
for port in 9000 8080; do
    for i in $(seq 300); do
        (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null && break
        kill -0 $served
        sleep 1
    done
done
PGPASSWORD=fennoren_bill psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U fennoren_bill -d fennoren_bill -f tests/testdata.sql
dotnet test tests/FennorenBillTransaction.Tests.vbproj --no-build -nologo
