#!/usr/bin/env bash
# Builds the native stand-ins with gcc, then the whole solution with dotnet build.
set -euo pipefail
cd "$(dirname "$0")"
gcc -shared -fPIC -O2 -o stubs/Windows/libWindows.so stubs/Windows/*.c
gcc -shared -fPIC -O2 -o stubs/Engine/libExciteTrans.so stubs/Engine/*.c
dotnet build Enterprise.sln -nologo -v q -clp:ErrorsOnly
