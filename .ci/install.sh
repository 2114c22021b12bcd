#!/usr/bin/env bash
# Installs Mono, Xvfb and the tools the program, its stand-ins (stubs/) and the tests need.
set -e
need=""
for cmd in mono Xvfb xwininfo import gcc; do command -v $cmd >/dev/null 2>&1 || need=1; done
[ -d /usr/lib/mono/4.5/Facades ] || need=1
if [ -n "$need" ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete ca-certificates-mono xvfb x11-utils imagemagick gcc >/dev/null
fi
