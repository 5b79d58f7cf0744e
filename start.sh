#!/usr/bin/env bash
# Builds the program if needed and starts it under Mono, in a virtual display where there is none.
# Arguments (a recording folder, or files in one) are opened as File > Open opens them.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
dotnet build "$here/src/zalratix.vbproj" -nologo -v q >/dev/null
export MONO_IOMAP=all LANG=C.UTF-8 LC_ALL=C.UTF-8
cmd=(mono "$here/src/bin/Debug/net48/zalratix.exe" "$@")
[ -n "${DISPLAY:-}" ] || cmd=(xvfb-run -a -s "-screen 0 1280x1024x24" "${cmd[@]}")
exec "${cmd[@]}"
