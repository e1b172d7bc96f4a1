#!/usr/bin/env bash
# Builds Impxupdater and starts it under Mono against the update site stand-in, from a run folder of
# its own (out/impxupdater): program/ holds Impxupdater, VarApp, the browser engine stand-in and a
# placeholder IMPXPLORER.exe; home/ is the user's (Documents, Desktop); it is also ALLUSERSPROFILE.
# Usage: bash 002_Impxupdater/start.sh [port]   (the site stand-in's port, 8765 unless given)
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
stubs="$here/../stubs"
mkdir -p "$here/../out/impxupdater"
run=$(cd "$here/../out/impxupdater" && pwd)
port=${1:-8765}
for project in "$here/src/Impxupdater.vbproj" "$stubs/mono-webkit/mono-webkit.vbproj" "$stubs/update-server/update-server.vbproj"; do
  dotnet build "$project" -o "$run/build" >/dev/null
done
mkdir -p "$run/program" "$run/home"
cp "$run/build/"*.dll "$run/build/Impxupdater.exe" "$run/build/Impxupdater.exe.config" "$run/program/"
# the product, older than the site's: its update renames or creates the shortcuts
[ -e "$run/program/IMPXPLORER.exe" ] || touch -d 2020-01-01 "$run/program/IMPXPLORER.exe"
# Windows' folders: Documents is HOME, the desktop is ALLUSERSPROFILE\<desktop path>
export HOME="$run/home" ALLUSERSPROFILE="$run"
mkdir -p "$run/$HOME/Desktop"
mono "$run/build/update-server.exe" "$stubs/update-server/site" "$port" &
server=$!
trap 'kill $server' EXIT
cd "$run/program"
export MONO_IOMAP=all MONO_BROWSER_ENGINE=webkit http_proxy="http://127.0.0.1:$port"
if [ -z "${DISPLAY:-}" ]; then xvfb-run -a mono Impxupdater.exe; else mono Impxupdater.exe; fi
