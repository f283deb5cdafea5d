#!/bin/bash
# Installs what is missing (Debian's Mono and Xvfb), builds, and runs the tests under Xvfb.
set -e
cd "$(dirname "$0")"
packages="mono-devel libmono-system-windows-forms4.0-cil libmono-system-xml-linq4.0-cil xvfb xauth fonts-wqy-microhei"
dpkg -s $packages >/dev/null 2>&1 || { apt-get update -qq && apt-get install -y -qq --no-install-recommends $packages >/dev/null; }
dotnet build tests/tests.vbproj
cd tests/bin/Debug/net48
PATH="$OLDPWD/stubs:$PATH" MONO_IOMAP=all xvfb-run -a mono xunit.console.exe tests.dll
