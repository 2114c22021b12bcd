#!/usr/bin/env bash
# Installs Mono, Xvfb and the tools the program, its stand-ins (stubs/) and the tests need, makes
# the update server's test certificate, and points the server names the code uses at this machine.
set -e
cd "$(dirname "$0")/.."
need=""
for cmd in mono Xvfb xwininfo import gcc node openssl; do command -v $cmd >/dev/null 2>&1 || need=1; done
[ -f /usr/lib/mono/4.5/Facades/netstandard.dll ] && command -v cert-sync >/dev/null 2>&1 || need=1
if [ -n "$need" ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete ca-certificates-mono xvfb x11-utils \
    imagemagick gcc nodejs openssl >/dev/null
fi
bash stubs/update-server/certs.sh
grep -q " update.example" /etc/hosts || \
  echo "127.0.0.1 update.example ftp.vendor.example www.vendor.example update.vendor.example smtp.1und1.de ServerHost01 ServerMain01" >> /etc/hosts
