#!/bin/bash
# Builds the whole solution and runs every *Tests project under Mono (Xvfb for Windows Forms).
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build SolderingManager.slnx -nologo -v q
# Mono opens the pseudo-terminal of the station stand-in only with this preloaded (stubs/ptyioctl).
gcc -shared -fPIC -o stubs/ptyioctl/libptyioctl.so stubs/ptyioctl/ptyioctl.c -ldl
RUNNER=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
PASSED=0; FAILED=0
for DLL in $(ls -d */*Tests/bin/Debug/net48/*Tests.dll); do
  OUT=$(LD_PRELOAD=$PWD/stubs/ptyioctl/libptyioctl.so xvfb-run -a mono "$RUNNER" "$DLL" -noshadow 2>&1) || true
  echo "$OUT"
  T=$(echo "$OUT" | grep -oP 'Total: \K[0-9]+' | tail -1); F=$(echo "$OUT" | grep -oP 'Failed: \K[0-9]+' | tail -1)
  E=$(echo "$OUT" | grep -oP 'Errors: \K[0-9]+' | tail -1)
  [ -z "$T" ] && { echo "no result from $DLL"; FAILED=$((FAILED+1)); continue; }
  PASSED=$((PASSED+T-F)); FAILED=$((FAILED+F+E))
done
echo "$PASSED passed, $FAILED failed"
[ "$FAILED" -eq 0 ] && [ "$PASSED" -gt 0 ]
