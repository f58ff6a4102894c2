#!/usr/bin/env bash
# Builds every part: the native stand-ins in stubs/ with gcc, then the solution with the dotnet SDK.
set -e
cd "$(dirname "$0")"
mkdir -p stubs/lib
gcc -shared -fPIC -O2 -o stubs/lib/libcoredll.so stubs/coredll/coredll.c
gcc -shared -fPIC -O2 -o stubs/lib/libgdi32.so stubs/gdi32/gdi32.c -ldl
dotnet build FrontEnd.slnx -nologo -v q "$@"
