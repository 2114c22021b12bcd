#!/usr/bin/env bash
# Installs Mono, Xvfb and the tools the program, its stand-ins (stubs/) and the tests need, makes
# the update server's test certificate, and points the server names the code uses at this machine.
set -e
cd "$(dirname "$0")/.."
need=""
for cmd in mono Xvfb xwininfo import gcc openssl locale-gen; do command -v $cmd >/dev/null 2>&1 || need=1; done
[ -f /usr/lib/mono/4.5/Facades/netstandard.dll ] && command -v cert-sync >/dev/null 2>&1 || need=1
if [ -n "$need" ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete ca-certificates-mono xvfb x11-utils \
    imagemagick gcc openssl locales >/dev/null
fi
# Node.js with npm comes with the machine image; where it does not, Debian's.
command -v npm >/dev/null 2>&1 || DEBIAN_FRONTEND=noninteractive apt-get install -y -qq nodejs npm >/dev/null
# The program is written for German workstations: the de_DE.UTF-8 locale (.ci/env.sh sets it).
locale -a 2>/dev/null | grep -q '^de_DE.utf8$' || { sed -i 's/^# *de_DE.UTF-8/de_DE.UTF-8/' /etc/locale.gen; locale-gen >/dev/null; }
# PostgreSQL, which the SQL Server stand-in (stubs/sql-server) hands the SQL work to.
command -v pg_ctlcluster >/dev/null 2>&1 && ls /usr/lib/postgresql/*/bin/postgres >/dev/null 2>&1 || \
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq postgresql >/dev/null
# The server stand-ins' npm packages (stubs/package.json).
[ -d stubs/node_modules/ssh2 ] && [ -d stubs/node_modules/smtp-server ] && [ -d stubs/node_modules/ftp-srv ] && [ -d stubs/node_modules/pg ] || (cd stubs && npm ci --no-audit --no-fund >/dev/null 2>&1)
bash stubs/update-server/certs.sh
grep -q " update.example" /etc/hosts || \
  echo "127.0.0.1 update.example ftp.vendor.example www.vendor.example update.vendor.example www.updates.example smtp.1und1.de ServerHost01 ServerMain01" >> /etc/hosts
