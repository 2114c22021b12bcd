#!/usr/bin/env bash
# Starts "Start AlreTix" under Mono on the display (Xvfb when none is set), with the stand-ins.
# Mono runs the program through a copy of itself named "Start AlreTix", so that the process
# carries the program's name as on Windows (the single-instance check looks for it).
cd "$(dirname "$0")/.."
bash .ci/install.sh || exit 1
source .ci/env.sh
dotnet build 003_StartAlreTix/src/StartAlreTix.vbproj -nologo -v q || exit 1
bin=003_StartAlreTix/src/bin/Debug/net48
# The trace (setting ShowTraceP) writes to C:\tmp, which under Mono is the folder C:/tmp below the
# working folder; Mono would make its own folder literally named "C:\tmp" and write beside it.
mkdir -p "C:/tmp"
[ -x "$bin/Start AlreTix" ] || cp "$(readlink -f "$(command -v mono)")" "$bin/Start AlreTix"
exec "$bin/Start AlreTix" "$bin/Start AlreTix.exe" "$@"
