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
export HOST_ANSWER_DELAY="${HOST_ANSWER_DELAY:-2}" HOST_SCREENSHOT="${HOST_SCREENSHOT:-}"
. "$here/settings-env.sh" "$here/InventorHost/InventorHost.vbproj"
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
