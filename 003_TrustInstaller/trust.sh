#!/usr/bin/env bash
# start.sh trust install <swWEP> <install folder> <manifest file name>
# start.sh trust uninstall <install folder> <manifest file name>
# Runs TrustInstaller.dll in the InstallUtil stand-in (Mono's installutil passes no parameters)
# with the values as installer parameters, then prints the user's inclusion list, which Mono
# keeps as files under ~/.mono/registry.
set -uo pipefail
top=$(cd "$(dirname "$0")/.." && pwd)
util=$top/stubs/InstallUtil/bin/Debug/net48/InstallUtil.exe
dll=$top/003_TrustInstaller/src/bin/Debug/net48/TrustInstaller.dll
[ -e "$util" ] && [ -e "$dll" ] || bash "$top/build.sh" >&2
usage() { sed -n 2,3p "$0"; exit 2; }
folder() { p=$(realpath -m "$1"); echo "${p%/}/"; }   # an installer passes its folder so: absolute, ending in /
case "${1:-}" in
  install) [ $# -eq 4 ] || usage; args=("/swWEP=$2" "/strInstPath=$(folder "$3")" "/strVsto=$4") ;;
  uninstall) [ $# -eq 3 ] || usage; args=(/u "/strInstPath=$(folder "$2")" "/strVsto=$3") ;;
  *) usage ;;
esac
mono "$util" "${args[@]}" "$dll"; rc=$?
list=$HOME/.mono/registry/CurrentUser/software/microsoft/vsto/security/inclusion
echo "The user's inclusion list (HKEY_CURRENT_USER\\Software\\Microsoft\\VSTO\\Security\\Inclusion):"
n=0
for v in "$list"/*/values.xml; do
  [ -e "$v" ] || continue
  n=$((n + 1)); echo "  $(basename "$(dirname "$v")")"
  tr -d '\n' <"$v" | grep -o '<value name="[^"]*"type="string">[^<]*' |
    sed -E 's/<value name="([^"]*)"type="string">/    \1: /; s/&lt;/</g; s/&gt;/>/g; s/&amp;/\&/g'
done
echo "  entries: $n"
exit $rc
