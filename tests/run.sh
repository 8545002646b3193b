#!/usr/bin/env bash
# Installs what the program and its tests need, loads the stand-in database, then builds and runs the tests under Xvfb.
set -eu
cd "$(dirname "$0")/.."
if ! dpkg -s mono-complete xvfb xauth fonts-ipafont-gothic >/dev/null 2>&1; then
  apt-get update -q && DEBIAN_FRONTEND=noninteractive apt-get install -y -q mono-complete xvfb xauth fonts-ipafont-gothic
fi
bash stubs/db.sh
LANG=ja_JP.UTF-8 MONO_IOMAP=all DOTNET_CLI_UI_LANGUAGE=en xvfb-run -a dotnet test tests/Tests.vbproj
