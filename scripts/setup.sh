#!/usr/bin/env bash
# Once per machine (as root): the Debian packages, the database of the BancoDados module and the
# local certificate authority of the https service stand-in.
set -e
cd "$(dirname "$0")/.."
pkgs="mono-complete xvfb xauth xclip mariadb-server xdg-utils python3-pyftpdlib libgdiplus ca-certificates-mono gcc openssl"
missing=$(for p in $pkgs; do dpkg -s "$p" >/dev/null 2>&1 || echo "$p"; done)
if [ -n "$missing" ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $missing >/dev/null
fi
if ! mysqladmin ping >/dev/null 2>&1; then
  service mariadb start >/dev/null 2>&1 || (mysqld_safe >/dev/null 2>&1 &)
  for i in $(seq 30); do mysqladmin ping >/dev/null 2>&1 && break; sleep 1; done
fi
mysql -u root < src/Sql/veltatia.sql
[ -f out/certs/server.pfx ] || bash stubs/services/make-certs.sh out/certs
