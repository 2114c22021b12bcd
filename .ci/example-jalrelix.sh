#!/usr/bin/env bash
# The JalreLix example: starts the SQL Server stand-in (on PostgreSQL, started by .ci/env.sh)
# and runs examples/JalreLixExample on the display (Xvfb :99 when DISPLAY is not set); it prints
# each step, and after 5 seconds a screenshot of the window goes to FOLDER/jalrelix.png. The
# Outlook stand-in writes the mail into FOLDER/outlook-mails. FOLDER: the first argument, else a
# new temp folder.
cd "$(dirname "$0")/.."
bash .ci/install.sh || exit 1
source .ci/env.sh
dotnet build examples/JalreLixExample/JalreLixExample.vbproj -nologo -v q || exit 1
folder="${1:-$(mktemp -d)}"
mkdir -p "$folder" && folder=$(cd "$folder" && pwd)
node stubs/sql-server/server.js 1433 & sql=$!
trap 'kill $sql 2>/dev/null' EXIT
sleep 1
STUB_LOG_DIR="$folder" mono examples/JalreLixExample/bin/Debug/net48/JalreLixExample.exe 8 & example=$!
sleep 5
import -window root "$folder/jalrelix.png"
wait $example
echo "== Ordner: $folder"
for mail in "$folder"/outlook-mails/*; do echo "-- $mail"; cat "$mail"; echo; done
