#!/usr/bin/env bash
# Starts a program of the suite (see README):
#   bash run.sh renvinor <user> <password> <OPTION> [params...]
# Windows Forms programs run under Mono, on this display or, without one, under Xvfb.
set -eu
cd "$(dirname "$0")"
export MONO_IOMAP=all
program=${1:-}
[ $# -gt 0 ] && shift
gui() {
  if [ -n "${DISPLAY:-}" ]; then mono "$@"; else xvfb-run -a mono "$@"; fi
}
case "$program" in
  renvinor)
    dotnet build 002_AUDRenviNor/src -nologo -v:q >/dev/null
    cd 002_AUDRenviNor/src/bin/Debug/net48
    gui AUDRenviNor.exe "$@" ;;
  *)
    echo "usage: bash run.sh renvinor <user> <password> <OPTION> [params...]" >&2
    exit 2 ;;
esac
