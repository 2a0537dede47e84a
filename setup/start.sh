#!/usr/bin/env bash
# Starts one of the programs (GTSKPrinting, GTSKPhoto, ...) on the laid-out tree: G7ROOT defaults to
# .run/G7ROOT, ODBCINI to its odbc.ini, MONO_IOMAP=all. The runtime runs under the program's own name (a
# copy of mono in $G7ROOT/bin), because Mono lists every other mono process as mono-sgen and the
# programs look for a running copy of themselves by process name.
set -eu
here="$(cd "$(dirname "$0")/.." && pwd)"
name="$1"; shift
export G7ROOT="${G7ROOT:-$here/.run/G7ROOT}"
export ODBCINI="${ODBCINI:-$G7ROOT/odbc.ini}" MONO_IOMAP=all
mkdir -p "$G7ROOT/bin"
[ -x "$G7ROOT/bin/$name" ] || cp "$(readlink -f "$(command -v mono)")" "$G7ROOT/bin/$name"
exec "$G7ROOT/bin/$name" "$here/bin/$name/$name.exe" "$@"
