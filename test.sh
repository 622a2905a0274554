#!/usr/bin/env bash
# Builds every part (Suite.proj) and runs every test project under Mono, on Xvfb when there is no
# display. Ends with the line "N passed, N failed".
cd "$(dirname "$0")"
if [ -z "${DISPLAY:-}" ] && [ -z "${IN_XVFB:-}" ]; then
  IN_XVFB=1 exec xvfb-run -a -s "-screen 0 1024x768x24" "$0" "$@"
fi
export MONO_IOMAP=all FONTCONFIG_FILE="$PWD/stubs/fonts.conf"
if ! dotnet build Suite.proj -nologo -v q -clp:ErrorsOnly; then
  echo "build failed"
  echo "0 passed, 1 failed"
  exit 1
fi
# Programs reach the stand-in server (stubs/Server) through the standard proxy setting; the tests
# start it in-process on this port. The build above reaches the package registry directly.
export http_proxy=http://127.0.0.1:8089/ no_proxy= PATH="$PWD/stubs/bin:$PATH"
runner=$(ls ~/.nuget/packages/nunit.consolerunner/*/tools/nunit3-console.exe | tail -n 1)
passed=0; failed=0
for dll in $(find . -path '*/bin/Release/*Tests.dll' -not -path '*/obj/*' | sort); do
  name=$(basename "$dll" .dll)
  case "$(dirname "$dll")" in */"$name"/bin/Release|*/tests/bin/Release) ;; *) continue ;; esac
  echo "== $name"
  out=$(timeout 900 mono "$runner" "$dll" --inprocess --noresult --labels=Before 2>&1)
  echo "$out" | grep -E "^(=>|  [0-9]+\) |Test Count|   at |Expected|But was|  But|  Expected)" | head -200
  summary=$(echo "$out" | grep -E "^ *Test Count:" | tail -n 1)
  if [ -z "$summary" ]; then
    echo "$out" | tail -n 30
    failed=$((failed + 1)); continue
  fi
  p=$(echo "$summary" | sed -E 's/.*Passed: ([0-9]+).*/\1/')
  f=$(echo "$summary" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
  passed=$((passed + p)); failed=$((failed + f))
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
