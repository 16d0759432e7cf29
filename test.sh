#!/bin/sh
# Builds the solution and runs both test assemblies under Mono and Xvfb.
# Ends with the line "N passed, N failed".
root=$(cd "$(dirname "$0")" && pwd)
cd "$root" || exit 1
dotnet build Galtarix.sln -v q -nologo || exit 1
runner=${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
scratch=$(mktemp -d)
export MONO_IOMAP=all MONO_REGISTRY_PATH="$scratch/registry" HOME="$scratch/home" REPO_ROOT="$root"
passed=0; failed=0
for t in tests/CSharp.Tests/bin/CSharp.Tests.dll tests/VisualBasic.Tests/bin/VisualBasic.Tests.dll; do
  xvfb-run -a -n $((100 + $$ % 800)) mono "$runner" "$t" -noshadow -parallel none > "$scratch/out.txt" 2>&1
  cat "$scratch/out.txt"
  line=$(grep -E 'Total: [0-9]+, Errors' "$scratch/out.txt" | tail -1)
  if [ -z "$line" ]; then failed=$((failed + 1)); continue; fi
  total=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/')
  f=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
  e=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+).*/\1/')
  s=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
  passed=$((passed + total - f - e - s)); failed=$((failed + f + e))
done
rm -rf "$scratch"
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
