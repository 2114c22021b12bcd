#!/usr/bin/env bash
# The IxteVex example: starts the SFTP, web and mail server stand-ins on a new folder and runs
# examples/IxteVexExample against them; the customer's side lies in FOLDER/Kunde, the server's
# files in FOLDER/Server, the received mails in FOLDER/Mails. FOLDER: the first argument, else a
# new temp folder.
cd "$(dirname "$0")/.."
bash .ci/install.sh || exit 1
source .ci/env.sh
dotnet build examples/IxteVexExample/IxteVexExample.vbproj -nologo -v q || exit 1
folder=$(mkdir -p "${1:-$(mktemp -d)}" && cd "${1:-$(mktemp -d)}" && pwd)
mkdir -p "$folder/Server" "$folder/Mails"
node stubs/sftp-server/server.js "$folder/Server" 22 & sftp=$!
node stubs/update-server/server.js "$folder/Server" 443 80 & web=$!
node stubs/smtp-server/server.js "$folder/Mails" 587 & smtp=$!
trap 'kill $sftp $web $smtp 2>/dev/null' EXIT
sleep 2
mono examples/IxteVexExample/bin/Debug/net48/IxteVexExample.exe "$folder/Kunde" "$folder/Server"
echo "== Ordner: $folder"
ls "$folder/Mails"
