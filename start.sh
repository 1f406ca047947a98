#!/bin/bash
# Installs the page's npm packages, builds the site and serves it through Mono's FastCGI server
# behind nginx, both on 127.0.0.1: http://127.0.0.1:$PORT/BloodBank/SelectBagsWithStatus.aspx
# (PORT defaults to 8080, the FastCGI server listens on PORT + 1). Ctrl+C stops both.
set -e
root=$(cd "$(dirname "$0")" && pwd)
port=${PORT:-8080}
npm install --prefix "$root/src" --no-audit --no-fund
dotnet build "$root/src/App.vbproj" -nologo -v q
run=$(mktemp -d)
mkdir "$run/logs"
sed -e "s|@PORT@|$port|g; s|@FCGI@|$((port + 1))|g; s|@ROOT@|$root|g" "$root/nginx.conf" > "$run/nginx.conf"
trap 'kill $(jobs -p) 2>/dev/null; wait; rm -rf "$run"' EXIT
trap 'exit 130' INT TERM
# stubs/ on PATH for the FastCGI server: Mono's ASP.NET runs stubs/vbnc to compile the markup.
PATH="$root/stubs:$PATH" fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:$((port + 1)) &
nginx -p "$run" -c "$run/nginx.conf" &
echo "Serving http://127.0.0.1:$port/BloodBank/SelectBagsWithStatus.aspx (Ctrl+C stops)"
wait
