#!/usr/bin/env bash
# Starts the update server stand-in for https://update.example/ on 127.0.0.1:443, serving FOLDER
# (VersionInfo.txt, StartAlretixUpdater.zip, StartAlretix<version>.zip under FOLDER/StartAlretix).
cd "$(dirname "$0")/.."
bash .ci/install.sh || exit 1
exec node stubs/update-server/server.js "${1:?usage: .ci/update-server.sh FOLDER}"
