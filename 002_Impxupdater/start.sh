#!/usr/bin/env bash
# Builds Impxupdater and starts it under Mono from a program folder of its own (out/impxupdater/program),
# beside a placeholder IMPXPLORER.exe, the product it updates.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
run="$here/../out/impxupdater"
dotnet build "$here/src/Impxupdater.vbproj" -o "$run/build" >/dev/null
mkdir -p "$run/program"
cp "$run/build/"* "$run/program/"
touch "$run/program/IMPXPLORER.exe"
cd "$run/program"
export MONO_IOMAP=all
if [ -z "${DISPLAY:-}" ]; then exec xvfb-run -a mono Impxupdater.exe; else exec mono Impxupdater.exe; fi
