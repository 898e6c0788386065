#!/usr/bin/env bash
# Installs what the build and the tests need from Debian's packages (Mono, MariaDB) when it is missing.
set -euo pipefail
if command -v mono >/dev/null && command -v mariadbd >/dev/null && command -v mariadb >/dev/null; then exit 0; fi
SUDO=""
if [ "$(id -u)" != 0 ]; then SUDO=sudo; fi
export DEBIAN_FRONTEND=noninteractive
$SUDO apt-get update -q
$SUDO apt-get install -y -q mono-complete mariadb-server mariadb-client
