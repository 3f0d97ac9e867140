#!/usr/bin/env bash
# Builds every part, the stand-ins, the examples and the tests, then runs all tests under Mono.
#   bash build.sh          build and test
#   bash build.sh --no-test  build only
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
out=.build
mkdir -p "$out"

# Native stand-ins (stubs/<name>/<name>.c -> stubs/<name>/lib<name>.so), copied beside the assemblies that need them.
for c in stubs/*/*.c; do
  [ -e "$c" ] || continue
  gcc -shared -fPIC -O2 -o "$(dirname "$c")/lib$(basename "$c" .c).so" "$c"
done

# Every project in the tree (build.proj finds them).
dotnet build build.proj -nologo -v q -clp:NoSummary

[ "${1:-}" = "--no-test" ] && exit 0

# All test assemblies (tests/ folders), run by xunit's console runner under Mono.
runner=$(find ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48 -name xunit.console.exe | head -n 1)
mapfile -t dlls < <(find . -path '*/tests/*/bin/Release/*' -name '*Tests.dll' -not -path '*/obj/*' | sort)
# One process each, without a test AppDomain: Mono can hang unloading a domain whose timer thread it aborts.
rc=0
rm -f "$out"/*.xml
for dll in "${dlls[@]}"; do
  xvfb-run -a mono "$runner" "$dll" -noappdomain -parallel none -noshadow -xml "$out/$(basename "$dll" .dll).xml" || rc=$?
done
awk -F'"' '/<assembly /{for(i=1;i<NF;i++){if($i~/ passed=$/)p+=$(i+1); if($i~/ failed=$/)f+=$(i+1)}} END{print p+0 " passed, " f+0 " failed"}' "$out"/*.xml
exit $rc
