#!/usr/bin/env bash
# Makes the test certificate authority and the certificate for update.example that the update
# server stand-in uses, and adds the authority to the system's and Mono's trusted certificates
# (update-ca-certificates; ca-certificates-mono syncs Mono's store). Needs root. Once a machine:
# the files lie in /var/lib/alretix-test-certs for every checkout.
set -e
dir=/var/lib/alretix-test-certs
[ -f "$dir/update.example.crt" ] && [ -f /usr/local/share/ca-certificates/alretix-test-ca.crt ] && exit 0
mkdir -p "$dir"
cd "$dir"
openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=AlreTix Test CA $(date +%s%N)" \
  -keyout ca.key -out ca.crt 2>/dev/null
openssl req -newkey rsa:2048 -nodes -subj "/CN=update.example" \
  -keyout update.example.key -out update.example.csr 2>/dev/null
printf 'subjectAltName=DNS:update.example\nbasicConstraints=CA:FALSE\nextendedKeyUsage=serverAuth\n' > ext.cnf
openssl x509 -req -in update.example.csr -CA ca.crt -CAkey ca.key -CAcreateserial -days 3650 \
  -extfile ext.cnf -out update.example.crt 2>/dev/null
cp ca.crt /usr/local/share/ca-certificates/alretix-test-ca.crt
update-ca-certificates >/dev/null 2>&1
