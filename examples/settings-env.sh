# Sourced by run-example.sh and run-host.sh (with $here, $root and CAD44ROOT set): the settings environment of a
# start on copies of the shipped settings in CAD44ROOT (a start writes into them), the net/subst stand-ins first
# on the PATH, then builds the project $1 quietly and changes into CAD44ROOT.
# CAD44ROOT is laid out as the settings describe it: Testat.ini in the participant's service folder home/Service44.
mkdir -p "$CAD44ROOT/home/Service44"; cp "$root/001_ALTEREL/settings/ALTEREL.ini" "$CAD44ROOT/"
cp "$root/001_ALTEREL/settings/Testat.ini" "$CAD44ROOT/home/Service44/"
export CAD44GIni="$CAD44ROOT/ALTEREL.ini"
export CAD44UIni="$CAD44ROOT/home/Service44/Testat.ini"
export DRIVE_MAPPINGS="${DRIVE_MAPPINGS:-$here/ALTERELExample/Laufwerke.txt}"
export PATH="$root/stubs/netuse:$root/stubs/subst:$PATH"
export MONO_IOMAP=all
if ! log="$(dotnet build "$1" -nologo -v q 2>&1)"; then
  echo "$log" | grep -E "error" >&2; exit 1
fi
cd "$CAD44ROOT"
