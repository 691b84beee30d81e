#!/usr/bin/env bash
# Installs what a fresh machine lacks (Mono, Xvfb, sqlite3, the Italian locale), builds the program
# and its tests, then runs the xunit tests under Mono (and Xvfb, for the forms).
set -e
cd "$(dirname "$0")/.."
need=""
for p in mono-complete xvfb xauth sqlite3 locales; do
  dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"
done
if [ -n "$need" ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $need >/dev/null
fi
# The code assumes the Italian culture (decimal comma, dd/mm/yyyy).
if ! locale -a | grep -qi '^it_IT.utf8$'; then
  sed -i 's/^# *it_IT.UTF-8 UTF-8/it_IT.UTF-8 UTF-8/' /etc/locale.gen
  locale-gen >/dev/null
fi
dotnet build tests/Tests.vbproj -nologo -v q
export MONO_IOMAP=all LANG=it_IT.UTF-8
RUNNER=$(ls "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
xvfb-run -a mono "$RUNNER" tests/bin/Debug/net48/Tests.dll -parallel none "$@"
