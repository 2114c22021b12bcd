#!/usr/bin/env bash
# The IxteVex example: starts the SFTP, FTP, web, mail and SQL Server stand-ins (the latter on
# PostgreSQL, started by .ci/env.sh) on a new folder and runs examples/IxteVexExample against
# them; the customer's side lies in FOLDER/Kunde, the server's files in FOLDER/Server (the FTP
# login's VendorData/JuMaSXP/UpdateAll is the SFTP login's root), the received mails in
# FOLDER/Mails, the provider's workbook below /192.168.1.10/develop (the share). FOLDER: the first argument, else a new temp folder.
cd "$(dirname "$0")/.."
bash .ci/install.sh || exit 1
source .ci/env.sh
dotnet build examples/IxteVexExample/IxteVexExample.vbproj -nologo -v q || exit 1
folder="${1:-$(mktemp -d)}"
mkdir -p "$folder" && folder=$(cd "$folder" && pwd)
mkdir -p "$folder/Server/VendorData/JuMaSXP" "$folder/Mails"
[ -e "$folder/Server/VendorData/JuMaSXP/UpdateAll" ] || ln -s "$folder/Server" "$folder/Server/VendorData/JuMaSXP/UpdateAll"
node stubs/sftp-server/server.js "$folder/Server" 22 & sftp=$!
node stubs/ftp-server/server.js "$folder/Server" 21 & ftp=$!
node stubs/update-server/server.js "$folder/Server" 443 80 & web=$!
node stubs/smtp-server/server.js "$folder/Mails" 587 & smtp=$!
node stubs/sql-server/server.js 1433 & sql=$!
trap 'kill $sftp $ftp $web $smtp $sql 2>/dev/null' EXIT
sleep 2
mono examples/IxteVexExample/bin/Debug/net48/IxteVexExample.exe "$folder/Kunde" "$folder/Server"
echo "== Ordner: $folder"
ls "$folder/Mails"
