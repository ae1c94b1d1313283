#!/bin/bash
# Builds the app and serves src/ at http://127.0.0.1:8080/ until stopped.
cd "$(dirname "$0")" || exit 1
dotnet build src || exit 1
run=$(mktemp -d) && chmod 755 "$run" && ln -s "$PWD/src" "$run/src"
trap 'kill $(jobs -p) 2>/dev/null; wait; rm -rf "$run"' EXIT
trap 'exit 0' INT TERM
MONO_IOMAP=all fastcgi-mono-server4 --applications=/:"$PWD/src" --socket=tcp:127.0.0.1:9081 &
nginx -p "$run" -c "$PWD/nginx.conf" &
wait
