#!/usr/bin/env bash
# Installs what is missing (Mono, Xvfb), builds every project and runs the tests under Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
if ! dpkg -s mono-complete xvfb xauth >/dev/null 2>&1; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete xvfb xauth >/dev/null
fi
dotnet build tests/WindowsAppJwwSansya.Tests.vbproj -nologo -v quiet
# The tests run with a home of their own: Mono keeps the save dialog's last folder in
# ~/.mono/mwf_config, and theirs are temporary folders that they delete.
mkdir -p tests/bin/home
HOME="$PWD/tests/bin/home" MONO_IOMAP=all xvfb-run -a mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  tests/bin/Debug/net48/WindowsAppJwwSansya.Tests.dll -parallel none
