#!/usr/bin/env bash
# Builds the native stand-ins for the Windows DLLs the program declares (see each .c file's top):
# libkernel32stub.so (kernel32 change notifications, WaitForSingleObject) and libmprstub.so
# (mpr WNetGetUniversalName). The exe's .config maps kernel32 and mpr.dll to them.
set -euo pipefail
cd "$(dirname "$0")"
gcc -O2 -Wall -shared -fPIC -o libkernel32stub.so kernel32stub.c -lpthread
gcc -O2 -Wall -shared -fPIC -o libmprstub.so mprstub.c
