#!/usr/bin/env bash
# Installs what is missing, builds every part and runs all their tests under Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y mono-devel xvfb xauth
fi
status=0 passed=0 failed=0
for tests in */tests/*.vbproj; do
  dotnet build "$tests" -c Release -nologo -v quiet
  out="$(dirname "$tests")/bin/Release/net48"
  log=$(mktemp)
  MONO_IOMAP=all xvfb-run -a mono "$PWD/$out/xunit.console.exe" "$PWD/$out/$(basename "$tests" .vbproj).dll" | tee "$log" || status=1
  read -r total errors fails < <(sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\).*/\1 \2 \3/p' "$log") || true
  passed=$((passed + ${total:-0} - ${errors:-0} - ${fails:-0})) failed=$((failed + ${errors:-0} + ${fails:-0}))
done
echo "tests: $passed passed, $failed failed"
exit $status
