#!/usr/bin/env bash
# Installs the Debian packages the build and tests need when they are missing.
set -euo pipefail
need=()
for p in mono-complete xvfb xauth; do
  dpkg -s "$p" >/dev/null 2>&1 || need+=("$p")
done
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -q
  DEBIAN_FRONTEND=noninteractive apt-get install -y -q "${need[@]}"
fi
