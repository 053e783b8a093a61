#!/usr/bin/env bash
# Installs everything this machine needs to build, test and run Excise (Debian, as root).
set -euo pipefail
cd "$(dirname "$0")/.."
need=()
for p in mono-complete mono-fastcgi-server4 nginx-light mariadb-server fonts-dejavu-core; do
  dpkg -s "$p" >/dev/null 2>&1 || need+=("$p")
done
if [ ${#need[@]} -gt 0 ]; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y --no-install-recommends "${need[@]}"
fi
# Keep the Debian services from running on their own: the start script runs them on loopback.
systemctl disable --now mariadb nginx >/dev/null 2>&1 || true
service mariadb stop >/dev/null 2>&1 || true
service nginx stop >/dev/null 2>&1 || true
dotnet restore Excise.sln
if [ -f package.json ]; then npm install --no-audit --no-fund; fi
