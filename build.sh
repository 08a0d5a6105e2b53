#!/usr/bin/env bash
# Builds every part (All.slnx) and runs every test project (*/tests/*.Tests) under Mono in Xvfb.
# The last line it prints is "N passed, N failed"; it exits non-zero on a failed build or test.
set -u
cd "$(dirname "$0")"
dotnet build All.slnx -nologo -v q -clp:ErrorsOnly || { echo "0 passed, 1 failed"; exit 1; }
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all
# Tests run in a fresh home folder: Mono keeps its file dialogs' last folder (~/.mono) and the programs their
# settings there, which other runs on this machine change.
home=$(mktemp -d); export HOME=$home; trap 'rm -rf "$home"' EXIT
passed=0; failed=0
display=100
for dll in */tests/bin/Debug/net48/*.Tests.dll; do
  # Each test project starts Xvfb on a display number of its own (xvfb-run -a goes up from it while one is taken):
  # reusing the number of a server that is still going down can leave the next run without a display.
  # -noreset: Xvfb resets when its first client leaves, and a program that connects during that reset (seen on a
  # busy machine) gets no display.
  display=$((display + 1))
  # A test folder holding libSerialLines.so (stubs/SerialLines) runs with it preloaded, for its pseudo-terminals.
  out=$(cd "$(dirname "$dll")" && LD_PRELOAD=$(ls "$PWD/libSerialLines.so" 2>/dev/null) xvfb-run -a -n $display -s "-screen 0 1280x1024x24 -noreset" mono "$runner" "$(basename "$dll")" -noappdomain 2>&1)
  echo "$out"
  summary=$(echo "$out" | grep -E "^ +$(basename "$dll" .dll) +Total:")
  if [ -z "$summary" ]; then failed=$((failed + 1)); continue; fi
  total=$(echo "$summary" | sed -E 's/.*Total: ([0-9]+).*/\1/')
  bad=$(echo "$summary" | sed -E 's/.*Errors: ([0-9]+), Failed: ([0-9]+).*/\1 + \2/')
  bad=$((bad)); failed=$((failed + bad)); passed=$((passed + total - bad))
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
