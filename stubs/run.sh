#!/usr/bin/env bash
# Starts the program (001) as built in bin/, with the local server stand-in beside it: the
# program's server settings in bin/RenraRix.exe.config are pointed at this machine first.
# The page's calls are typed on standard input (see README.md); answers come on standard output.
set -euo pipefail
cd "$(dirname "$0")/.."
port=${PORT:-8765}
mkdir -p run
sed -i -e "s#http://support.vendor.example/#http://127.0.0.1:$port/#g" -e "s#http://reports.example/#http://127.0.0.1:$port/#g" \
  -e "s#http://127.0.0.1:[0-9]*/#http://127.0.0.1:$port/#g" bin/RenraRix.exe.config
mono bin/LocalServer.exe "$port" stubs/LocalServer/www > run/server.log 2>&1 &
server=$!
trap 'kill $server' EXIT
if [ -n "${DISPLAY:-}" ]; then
  mono bin/RenraRix.exe
else
  xvfb-run -a mono bin/RenraRix.exe
fi
