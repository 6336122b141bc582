#!/usr/bin/env bash
# Stand-in for the calling program, which is not part of this project: it writes the request
# file, starts the built program under Mono, waits for it to end and prints what was picked.
# Usage: stubs/caller.sh type=open "title=Pick files" "filter=Text|*.txt" flags=1577472
dir="${XDG_CONFIG_HOME:-$HOME/.config}/MD5 File Hasher"
mkdir -p "$dir"
for arg in "$@"; do printf '%s = "%s"\r\n' "${arg%%=*}" "${arg#*=}"; done > "$dir/comdlgs.dat"
MONO_IOMAP=all mono "$(dirname "$0")/../src/bin/Debug/net48/WindowsApplication1.exe"
cat "$dir/comdlgf.dat"
