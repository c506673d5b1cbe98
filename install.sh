#!/usr/bin/env bash
# Installs from Debian what building, starting and testing need beside the dotnet SDK:
# Mono to run the net48 build, Xvfb for a display, SQLite, certificates for Mono, openssl, and
# xdg-utils, whose xdg-open opens web pages.
set -e
pkgs="mono-complete xvfb xauth libsqlite3-0 ca-certificates-mono openssl xdg-utils"
missing=""
for p in $pkgs; do dpkg -s "$p" >/dev/null 2>&1 || missing="$missing $p"; done
if [ -n "$missing" ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $missing >/dev/null
fi
