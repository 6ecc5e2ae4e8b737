#!/usr/bin/env bash
# Builds LaunchTime, the stand-ins in stubs/ (beside LaunchTime.exe) and the tests.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build stubs/SettingConsole -nologo -v q
dotnet build tests -nologo -v q
for out in src/bin/Debug/net48 tests/bin/Debug/net48; do
  gcc -shared -fPIC -o "$out/libshlwapi.so" stubs/shlwapi.c
  gcc -shared -fPIC -o "$out/libuser32.so" stubs/user32.c -lX11 -lXtst -lgdiplus
done
