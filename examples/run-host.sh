#!/usr/bin/env bash
# Builds examples/InventorHost and runs it under Xvfb: the host plays Inventor for the bralano
# add-in (stand-in application, add-in created through its ProgId, Activate, a small assembly in
# the project folder, the button whose internal name is the first argument - default the help
# button UIRibbonCAD44HELP -, Deactivate). The environment is run-example.sh's: the shipped settings
# (copied into CAD44ROOT, then CAD44GIni, CAD44UIni), CAD44ROOT (default a folder in /tmp), the net/subst stand-ins on the
# PATH, HOME in CAD44ROOT for Mono's registry.
# Dialogs would block the headless run: a background loop answers each visible window with Return
# a few seconds after it appears (HOST_ANSWER_DELAY, default 2). HOST_SCREENSHOT=shot.png keeps a
# screenshot of each dialog before it is answered (shot-1.png, shot-2.png, ...).
set -eu
here="$(cd "$(dirname "$0")" && pwd)"
root="$(dirname "$here")"

export CAD44ROOT="${CAD44ROOT:-${TMPDIR:-/tmp}/alterel-host}"
# The add-in writes into both files (check records, a tutor's reference data): it works on copies in CAD44ROOT.
mkdir -p "$CAD44ROOT"; cp "$root/001_ALTEREL/settings/ALTEREL.ini" "$root/001_ALTEREL/settings/Testat.ini" "$CAD44ROOT/"
export CAD44GIni="$CAD44ROOT/ALTEREL.ini"
export CAD44UIni="$CAD44ROOT/Testat.ini"
export DRIVE_MAPPINGS="${DRIVE_MAPPINGS:-$here/ALTERELExample/Laufwerke.txt}"
export PATH="$root/stubs/netuse:$root/stubs/subst:$PATH"
export MONO_IOMAP=all
export HOST_ANSWER_DELAY="${HOST_ANSWER_DELAY:-2}" HOST_SCREENSHOT="${HOST_SCREENSHOT:-}"

if ! log="$(dotnet build "$here/InventorHost/InventorHost.vbproj" -nologo -v q 2>&1)"; then
  echo "$log" | grep -E "error" >&2; exit 1
fi
mkdir -p "$CAD44ROOT"
cd "$CAD44ROOT"
export HOME="$CAD44ROOT" HOST_EXE="$here/InventorHost/bin/Debug/InventorHost.exe"
exec xvfb-run -a bash -c '
  mono "$HOST_EXE" "$@" & host=$!
  ( n=0; while kill -0 $host 2>/dev/null; do
      for w in $(xdotool search --onlyvisible --maxdepth 1 --name "." 2>/dev/null); do
        echo "dialog: $(xdotool getwindowname $w 2>/dev/null)" >&2
        sleep "$HOST_ANSWER_DELAY"
        n=$((n + 1)); [ -z "$HOST_SCREENSHOT" ] || import -window root "${HOST_SCREENSHOT%.png}-$n.png"
        xdotool windowfocus $w key Return 2>/dev/null || true
      done
      sleep 0.5
    done ) &
  wait $host' host "$@"
