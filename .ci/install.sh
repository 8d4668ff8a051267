#!/bin/bash
# Installs what this machine lacks to build, run and test the suite (Debian).
set -e
need=""
command -v mono >/dev/null || need="$need mono-complete"
command -v mono-service >/dev/null || need="$need mono-complete"
command -v xvfb-run >/dev/null || need="$need xvfb xauth"
command -v import >/dev/null || need="$need imagemagick"
command -v sqlite3 >/dev/null || need="$need sqlite3"
command -v xdotool >/dev/null || need="$need xdotool"
if [ -n "$need" ]; then
  export DEBIAN_FRONTEND=noninteractive
  SUDO=""; [ "$(id -u)" = 0 ] || SUDO=sudo
  $SUDO apt-get update -q
  $SUDO apt-get install -y -q $need
fi
command -v dotnet >/dev/null || { echo "the .NET SDK (dotnet) is needed to build"; exit 1; }
