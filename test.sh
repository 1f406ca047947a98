#!/bin/bash
# Serves the page with ./start.sh, runs the tests against it, then stops the server.
cd "$(dirname "$0")"
export PORT=${PORT:-8080}
./start.sh & server=$!
trap 'kill $server; wait $server' EXIT
for i in $(seq 90); do
    curl -sfo /dev/null "http://127.0.0.1:$PORT/BloodBank/SelectBagsWithStatus.aspx" && break
    sleep 2
done
dotnet test tests
