#!/usr/bin/env bash
# Builds every project of Program.sln, then runs every test assembly under Mono with the xunit console runner.
# Ends with the line "N passed, N failed".
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
mkdir -p out
if ! dotnet build Program.sln -nologo -v q -clp:ErrorsOnly; then echo "0 passed, 1 failed"; exit 1; fi
runner=~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
x=""; [ -z "${DISPLAY:-}" ] && x="xvfb-run -a"
pass=0; fail=0
for dll in tests/*/bin/Debug/*.Tests.dll; do
  [ -f "$dll" ] || continue
  xml="out/$(basename "$dll" .dll).xml"; rm -f "$xml"
  $x mono "$runner" "$dll" -noshadow -parallel none -xml "$xml"
  if [ -f "$xml" ]; then
    p=$(grep -o '<assembly [^>]*' "$xml" | grep -o ' passed="[0-9]*"' | grep -o '[0-9]*' | awk '{s+=$1} END {print s+0}')
    f=$(grep -o '<assembly [^>]*' "$xml" | grep -oE ' (failed|errors)="[0-9]*"' | grep -o '[0-9]*' | awk '{s+=$1} END {print s+0}')
    pass=$((pass + ${p:-0})); fail=$((fail + ${f:-0}))
  else
    echo "no result from $dll"; fail=$((fail + 1))
  fi
done
echo "$pass passed, $fail failed"
[ "$fail" -eq 0 ]
