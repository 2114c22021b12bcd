#!/usr/bin/env bash
# Starts "Start AlreTix" under Mono on the display (Xvfb when none is set), with the stand-ins.
cd "$(dirname "$0")/.."
bash .ci/install.sh || exit 1
source .ci/env.sh
dotnet build 003_StartAlreTix/src/StartAlreTix.vbproj -nologo -v q || exit 1
exec mono "003_StartAlreTix/src/bin/Debug/net48/Start AlreTix.exe" "$@"
