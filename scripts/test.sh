#!/usr/bin/env bash
# Builds the whole solution and runs every test: starts MariaDB first (scripts/db.sh).
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
export LANG=en_US.UTF-8
bash "$root/scripts/db.sh"
dotnet test "$root/ZaldaLia.slnx" "$@"
