#!/usr/bin/env bash
# Builds the whole solution and runs every test: starts MariaDB first (scripts/db.sh).
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
export LANG=en_US.UTF-8
bash "$root/scripts/db.sh"
stub="$root/stubs/mtxmlmcr"; mkdir -p "$stub/bin" && gcc -shared -fPIC -O2 -Wall -o "$stub/bin/libmtxmlmcr.so" "$stub/mtxmlmcr.c"
export LD_LIBRARY_PATH="$stub/bin${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}" MTXMLMCR_FEEDER="${MTXMLMCR_FEEDER:-$stub/bin/feeder.txt}"
dotnet test "$root/ZaldaLia.slnx" "$@"
