#!/usr/bin/env bash
# Starts the host stand-in (stubs/ArcMap, a plain stand-in for ArcMap) with the sample map in
# stubs/ArcMap/data, or with the files given as arguments (.shp, .asc, TIN folders). It builds the
# solution when a source is newer than the program, registers the browser stand-in
# (stubs/browser/browser.exe) as the default browser in a private Mono machine registry
# (MONO_REGISTRY_PATH), and runs under the current display, or under xvfb-run where there is none.
set -euo pipefail
root="$(cd "$(dirname "$0")/../.." && pwd)"
exe="$root/stubs/ArcMap/bin/Debug/net48/ArcMap.exe"
if [ ! -f "$exe" ] || [ -n "$(find "$root" -path '*/bin' -prune -o -path '*/obj' -prune -o \( -name '*.vb' -o -name '*.cs' -o -name '*.resx' -o -name '*proj' \) -newer "$exe" -print -quit)" ]; then
  dotnet build "$root/FenlaNia.slnx"
fi
# The extension lower-cases the browser path it reads (GeoHelpers.GetDefaultBrowser): use a
# lower-case link where the real path has capitals.
browser="$root/stubs/browser/browser.exe"
if [ "$browser" != "${browser,,}" ]; then
  ln -sf "$browser" "/tmp/browser-stand-in-$(id -u).exe"; browser="/tmp/browser-stand-in-$(id -u).exe"
fi
export MONO_REGISTRY_PATH="${MONO_REGISTRY_PATH:-$HOME/.mono/host-registry}"
key="$MONO_REGISTRY_PATH/ClassesRoot/html/shell/open/command"
mkdir -p "$key"
printf '<values>\n<value name="" type="string">&quot;%s&quot; &quot;%%1&quot;</value>\n</values>\n' "$browser" > "$key/values.xml"
export MONO_IOMAP=all
data="$root/stubs/ArcMap/data"
files=("$data/dem.asc" "$data/dem2.asc" "$data/spot_tin" "$data/spot_ettin.shp" "$data/paths.shp" "$data/spot_heights.shp")
[ $# -gt 0 ] && files=("$@")
if [ -n "${DISPLAY:-}" ]; then
  exec mono "$exe" "${files[@]}"
else
  exec xvfb-run -a mono "$exe" "${files[@]}"
fi
