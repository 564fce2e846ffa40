#!/bin/bash
# Installs what is missing and builds (through start.sh), starts the site on its own port with the
# database recreated empty, runs the tests against it, and stops the site.
set -e
cd "$(dirname "$0")"
export PORT=${TEST_PORT:-8181}
RESETDB=1 setsid ./start.sh &
SITE=$!
trap 'kill -- -$SITE' EXIT
until curl -s -o /dev/null "http://127.0.0.1:$PORT/signin.axd"; do
  kill -0 $SITE || exit 1
  sleep 2
done
dotnet test tests/Tests.vbproj -nologo
