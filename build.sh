#!/usr/bin/env bash
# Builds the whole product into out/ and, with "test", runs every test project under tests/ on Mono.
#   ./build.sh          build only
#   ./build.sh test     build, then run all tests
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
CONFIG=${CONFIG:-Debug}
# native replacements of Windows DLLs (stubs/native/<name>.c -> out/lib<name>.so, found by Mono next to the assemblies)
mkdir -p out
for c in stubs/native/*.c; do
  [ -e "$c" ] || continue
  gcc -shared -fPIC -O2 -o "out/lib$(basename "${c%.c}").so" "$c" -ldl
done
# tests run from their own bin folders: let Mono find the native replacements in out/ there too
export LD_LIBRARY_PATH="$PWD/out${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
dotnet build VALRETIA.slnx -c "$CONFIG" -nologo -v:minimal
[ "${1:-}" = "test" ] || exit 0

NUGET=${NUGET_PACKAGES:-$HOME/.nuget/packages}
RUNNER="$NUGET/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
dlls=()
# the test projects that the solution holds
for proj in $(grep -o 'Path="tests/[^"]*\.Tests\.[a-z]*proj"' VALRETIA.slnx | cut -d'"' -f2); do
  name=$(basename "${proj%.*}")
  dlls+=("$(dirname "$proj")/bin/$CONFIG/$name.dll")
done
[ ${#dlls[@]} -gt 0 ] || { echo "no test projects"; exit 1; }
rm -rf out/test-results; mkdir -p out/test-results
rc=0
for dll in "${dlls[@]}"; do
  timeout 900 xvfb-run -a mono "$RUNNER" "$dll" -noappdomain -xml "out/test-results/$(basename "$dll" .dll).xml" || rc=1
done
# one closing line for all assemblies
passed=0; failed=0; skipped=0
for x in out/test-results/*.xml; do
  p=$(grep -o 'passed="[0-9]*"' "$x" | head -1 | tr -dc 0-9); f=$(grep -o 'failed="[0-9]*"' "$x" | head -1 | tr -dc 0-9)
  s=$(grep -o 'skipped="[0-9]*"' "$x" | head -1 | tr -dc 0-9)
  passed=$((passed + ${p:-0})); failed=$((failed + ${f:-0})); skipped=$((skipped + ${s:-0}))
done
echo "$passed passed, $failed failed, $skipped skipped"
exit $rc
