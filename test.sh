#!/usr/bin/env bash
# Installs what is missing, builds every part and runs all their tests under Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y mono-devel xvfb xauth
fi
status=0
for tests in */tests/*.vbproj; do
  dotnet build "$tests" -c Release -nologo -v quiet
  out="$(dirname "$tests")/bin/Release/net48"
  MONO_IOMAP=all xvfb-run -a mono "$PWD/$out/xunit.console.exe" "$PWD/$out/$(basename "$tests" .vbproj).dll" || status=1
done
exit $status
