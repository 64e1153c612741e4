#!/usr/bin/env bash
# make-certs.sh — part of the stand-in services (stubs/services): makes the local certificate
# authority and the TLS server certificate that StandIn.exe presents when a client tunnels
# (HTTP CONNECT) to the Invoicy hosts app|web|homolog.invoicy.com.br, and makes Mono trust the CA.
#
# usage: make-certs.sh <outdir>      (the project uses out/certs)
# writes: <outdir>/ca.key ca.crt server.key server.crt server.pfx
#   server.pfx password: "standin" (StandIn.exe uses it; env STANDIN_CERT_PASSWORD overrides)
# then:   cert-sync --user <outdir>/ca.crt   (Mono's per-user trust store, ~/.config/.mono)
# An existing CA/server pair in <outdir> is kept, so the trust already given stays valid;
# delete the folder to start again.
# Note: `cert-sync --user FILE` makes the user store hold exactly the certificates in FILE (others
# are removed), and its BTLS store names files by subject hash, so a new CA with the same subject
# as a trusted one is added and then removed in the same run. Each CA made here therefore gets a
# unique subject, and the BTLS store is checked (and synced again) afterwards.
set -euo pipefail

out="${1:?usage: make-certs.sh <outdir>}"
pass="${STANDIN_CERT_PASSWORD:-standin}"
hosts=(app.invoicy.com.br web.invoicy.com.br homolog.invoicy.com.br)
mkdir -p "$out"
cd "$out"

if [[ ! -s ca.key || ! -s ca.crt ]]; then
  openssl req -x509 -newkey rsa:2048 -nodes -sha256 -days 3650 \
    -keyout ca.key -out ca.crt \
    -subj "/O=ZendaRia stand-ins/CN=ZendaRia local test CA $(date +%Y%m%d%H%M%S)-$RANDOM" \
    -addext "basicConstraints=critical,CA:TRUE" \
    -addext "keyUsage=critical,keyCertSign,cRLSign" 2>/dev/null
fi

if [[ ! -s server.key || ! -s server.crt || ! -s server.pfx ]]; then
  san=""
  for h in "${hosts[@]}"; do san+="${san:+,}DNS:$h"; done
  cat > server.ext <<EXT
basicConstraints=critical,CA:FALSE
keyUsage=critical,digitalSignature,keyEncipherment
extendedKeyUsage=serverAuth
subjectAltName=$san
EXT
  openssl req -newkey rsa:2048 -nodes -sha256 -keyout server.key -out server.csr \
    -subj "/O=ZendaRia stand-ins/CN=${hosts[2]}" 2>/dev/null
  openssl x509 -req -in server.csr -CA ca.crt -CAkey ca.key -CAcreateserial \
    -days 1825 -sha256 -extfile server.ext -out server.crt 2>/dev/null
  # Mono 6.8 cannot read OpenSSL 3's default PKCS#12 (AES + PBKDF2): use 3DES/SHA1.
  openssl pkcs12 -export -inkey server.key -in server.crt -certfile ca.crt \
    -name standin -passout "pass:$pass" \
    -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1 -out server.pfx
  rm -f server.csr server.ext
fi

# Trust the CA for Mono (the user running the program and the tests).
btls_has_ca() {
  local want f
  want=$(openssl x509 -in ca.crt -noout -fingerprint -sha256)
  for f in "$HOME"/.config/.mono/new-certs/Trust/*; do
    [[ -f "$f" ]] && [[ "$(openssl x509 -in "$f" -noout -fingerprint -sha256 2>/dev/null)" == "$want" ]] && return 0
  done
  return 1
}
if command -v cert-sync >/dev/null 2>&1; then
  for try in 1 2; do
    cert-sync --quiet --user ca.crt
    btls_has_ca && break
  done
  btls_has_ca || { echo "make-certs: Mono's BTLS store does not hold $(pwd)/ca.crt" >&2; exit 1; }
fi
echo "certificates in $(pwd): ca.crt server.pfx"
