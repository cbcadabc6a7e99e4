#!/usr/bin/env bash
# Stand-in for the update server: serves stubs/update-server/ (the newest version number and a blank
# placeholder installer) over HTTP on port 80 with Python's http.server, in the foreground until stopped.
set -euo pipefail
cd "$(dirname "$0")/update-server"
exec python3 -m http.server 80
