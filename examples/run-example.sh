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
. "$here/settings-env.sh" "$here/ALTERELExample/ALTERELExample.vbproj"
HOME="$CAD44ROOT" exec mono "$here/ALTERELExample/bin/Debug/ALTERELExample.exe" "$@"
