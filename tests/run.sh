#!/bin/bash
# Installs what is missing, builds the program, its tests and the user32 stand-in, and runs the tests
# under Xvfb, with a window manager, against the LoTW list stand-in on 127.0.0.1.
set -e
export DEBIAN_FRONTEND=noninteractive
cd "$(dirname "$0")/.."
if ! command -v mono >/dev/null || ! command -v Xvfb >/dev/null || ! command -v openbox >/dev/null; then
    apt-get update && apt-get install -y mono-complete xvfb xauth openbox
fi
dotnet build tests
for dir in src/bin/Debug/net48 tests/bin/Debug/net48; do
    gcc -shared -fPIC -o $dir/libuser32.so stubs/user32/user32.c -lX11
done
touch -d '2026-12-10 12:00 UTC' stubs/lotw/lotw-user-activity.csv
python3 -m http.server 8765 --bind 127.0.0.1 --directory stubs/lotw >/dev/null 2>&1 &
trap "kill $!" EXIT
export LOTW_USER_LIST_URL=http://127.0.0.1:8765/lotw-user-activity.csv
xvfb-run -a sh -c 'openbox & sleep 1; mono "$0" tests/bin/Debug/net48/CheckLoTWUser.Tests.dll -noshadow' \
    "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
