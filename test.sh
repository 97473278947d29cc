#!/bin/sh
# Builds every project of ZentaDex.sln and runs every test assembly under Mono, inside Xvfb when no display is set.
cd "$(dirname "$0")" || exit 1
dotnet build ZentaDex.sln -c Release -nologo -v q || exit 1
export MONO_IOMAP=all
# The plug-in splits its paths at "\": a temp folder that ends in one (as Windows gives it) lets it find its log and
# temp folders (Command.arLogfolder, artemp).
tmp='/tmp/\'
mkdir -p "$tmp"
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
runner="$packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
status=0
for t in tests/*/bin/Release/*.Tests.dll; do
  [ -f "$t" ] || continue
  if [ -n "$DISPLAY" ]; then TMPDIR="$tmp" mono "$runner" "$t" -noappdomain || status=1
  else xvfb-run -a env TMPDIR="$tmp" mono "$runner" "$t" -noappdomain || status=1; fi
done
exit $status
