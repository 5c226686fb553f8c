#!/usr/bin/env bash
# Installs the Debian packages the build, the tests and the programs need, where they are missing.
set -euo pipefail
need=()
command -v mono >/dev/null || need+=(mono-complete)
command -v xvfb-run >/dev/null || need+=(xvfb)
command -v xauth >/dev/null || need+=(xauth)
[ -x /usr/sbin/mariadbd ] || need+=(mariadb-server)   # the IxleVo database (scripts/ixlevo-db.sh)
if [ ${#need[@]} -gt 0 ]; then
  SUDO=""; [ "$(id -u)" -eq 0 ] || SUDO=sudo
  $SUDO apt-get update
  DEBIAN_FRONTEND=noninteractive $SUDO apt-get install -y "${need[@]}"
fi
vb=/usr/lib/mono/gac/Microsoft.VisualBasic/10.0.0.0__b03f5f7f11d50a3a/Microsoft.VisualBasic.dll
[ -f "$vb" ] || { echo "MISSING: Mono's Visual Basic run-time $vb" >&2; exit 1; }
