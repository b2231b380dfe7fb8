#!/usr/bin/env bash
# Builds and runs examples/ALTERELExample under Mono: ALTEREL starts from copies of the shipped settings
# 001_ALTEREL/settings/ALTEREL.ini (CAD44GIni) and Testat.ini (CAD44UIni). CAD44ROOT is the folder
# for home, group and tutor data that the settings' paths point to (default: a folder in /tmp);
# the stand-ins for "net use" and "subst" (stubs/) go first on the PATH and list the drives of
# DRIVE_MAPPINGS. HOME points into CAD44ROOT as well, so that Mono's registry (HKCU) is the
# example's own and not the user's.
set -eu
here="$(cd "$(dirname "$0")" && pwd)"
root="$(dirname "$here")"

export CAD44ROOT="${CAD44ROOT:-${TMPDIR:-/tmp}/alterel-example}"
# The start notes the drives it found in the participant's file: it works on copies in CAD44ROOT.
mkdir -p "$CAD44ROOT"; cp "$root/001_ALTEREL/settings/ALTEREL.ini" "$root/001_ALTEREL/settings/Testat.ini" "$CAD44ROOT/"
export CAD44GIni="$CAD44ROOT/ALTEREL.ini"
export CAD44UIni="$CAD44ROOT/Testat.ini"
export DRIVE_MAPPINGS="${DRIVE_MAPPINGS:-$here/ALTERELExample/Laufwerke.txt}"
export PATH="$root/stubs/netuse:$root/stubs/subst:$PATH"
export MONO_IOMAP=all

if ! log="$(dotnet build "$here/ALTERELExample/ALTERELExample.vbproj" -nologo -v q 2>&1)"; then
  echo "$log" | grep -E "error" >&2; exit 1
fi
mkdir -p "$CAD44ROOT"
cd "$CAD44ROOT"
HOME="$CAD44ROOT" exec mono "$here/ALTERELExample/bin/Debug/ALTERELExample.exe" "$@"
