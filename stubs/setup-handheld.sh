#!/usr/bin/env bash
# Stand-in for the handheld itself: lays out its folders for MONO_IOMAP=all, where \Application\x
# is /Application/x and \Windows\x is /Windows/x, with the stand-in program (stubs/StandIn) copied
# under the name of each handheld program that the code starts.
# Usage: bash stubs/setup-handheld.sh [LAUNCHER_FOLDER ...]
#   each LAUNCHER_FOLDER (default: the built launcher's) gets autoRDP.exe beside AMConnect35.exe.
# Build the solution first. It can be run again: it lays the handheld out anew.
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
standin="$root/stubs/StandIn/bin/Debug/net48/StandIn.exe"
[ -f "$standin" ] || { echo "setup-handheld: $standin is missing: build first" >&2; exit 1; }
[ $# -gt 0 ] || set -- "$root/003_AMConnect35/src/bin/Debug/net48"

mkdir -p /Application /Windows/DataWedge/Config/Profiles
# The handheld's names ignore case; File.Copy does not go through MONO_IOMAP's case folding.
ln -sfn /Application /application
ln -sfn /Windows /windows
install -m 755 "$standin" /Windows/DataWedge/DataWedge.exe
for name in wceload wpctsc ctlpnl; do
    install -m 755 "$standin" "/Windows/$name.exe"
done
# The profile that an installed DataWedge starts with.
printf '<?xml version="1.0" encoding="UTF-8"?><DWProfileConfig><PlugIns/></DWProfileConfig>' \
    > /Windows/DataWedge/Config/Profiles/Default.xml
# The cab shipped with the launcher: a blank placeholder. Only the launcher copies it to \Windows.
: > /Application/datawedge.cab
rm -f /Windows/datawedge.cab
for folder in "$@"; do
    mkdir -p "$folder"
    install -m 755 "$standin" "$folder/autoRDP.exe"
done
# The key that the handheld's remote-desktop client owns (Mono keeps HKLM here, in lower case).
mkdir -p "/etc/mono/registry/LocalMachine/software/microsoft/terminal server client"
