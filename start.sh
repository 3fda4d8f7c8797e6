#!/usr/bin/env bash
# README's start commands:
#   bash start.sh setup                                    the setup program (001)
#   bash start.sh trust install <swWEP> <folder> <manifest> | trust uninstall <folder> <manifest>   (003)
#   bash start.sh excel|powerpoint|word <document> [control ...]   an add-in in the Office host stand-in
set -euo pipefail
top=$(cd "$(dirname "$0")" && pwd)
[ -e "$top/stubs/OfficeHost/bin/Debug/net48/OfficeHost.exe" ] || bash "$top/build.sh" >&2
export MONO_IOMAP=all
cmd=${1:-}; shift || true
host() { exec mono "$top/stubs/OfficeHost/bin/Debug/net48/OfficeHost.exe" "$top/$1" "${@:2}"; }
case "$cmd" in
  setup) exec mono "$top/001_Marshalling/src/bin/Debug/net48/Marshalling.exe" "$@" ;;
  trust) exec bash "$top/003_TrustInstaller/trust.sh" "$@" ;;
  excel) host 004_ExcelJSVR2007/src/bin/Debug/net48/ExcelJSVR2007.dll "$@" ;;
  powerpoint) host 002_PPointJSVR2007/src/bin/Debug/net48/PPointJSVR2007.dll "$@" ;;
  word) OFFICEHOST_ADDIN="$top/005_WordJSVR2007/src/bin/Debug/net48/WordJSVR2007.dll" exec mono "$top/stubs/OfficeHost/bin/Debug/net48/OfficeHost.exe" "$@" ;;
  *) sed -n 2,5p "$0"; exit 2 ;;
esac
