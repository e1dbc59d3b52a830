#!/bin/sh
# Installs what the toolkit needs (Debian packages), builds every part and runs the tests under Mono
# and Xvfb, with a home of their own so that the user's registry and DPAPI keys stay untouched.
set -e
cd "$(dirname "$0")"
[ "$(id -u)" = 0 ] || SUDO=sudo
$SUDO apt-get update -qq
$SUDO apt-get install -y -qq --no-install-recommends mono-devel libmono-system-windows-forms4.0-cil \
    libmono-sqlite4.0-cil xvfb xauth sqlite3 gcc
dotnet build VelteTec.slnx -c Release
RUNNER="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
cd tests/bin/Release/net48
HOME="$(mktemp -d)" timeout 600 xvfb-run -a mono "$RUNNER" Tests.dll -noshadow
