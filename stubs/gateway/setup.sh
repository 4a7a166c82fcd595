#!/bin/sh
# Setup for the gateway stand-in (run as root; safe to run again):
#  - /etc/hosts points the code's gateway host names at 127.0.0.1;
#  - a CA made on this machine (state/, not in git) signs the server certificate (both names);
#  - the CA goes into the system store, and update-ca-certificates syncs Mono's store from it
#    (ca-certificates-mono's hook runs cert-sync).
set -e
here=$(cd "$(dirname "$0")" && pwd)
state="$here/state"
names="ws.smsgateway.example ws.sms-gateway.example"
mkdir -p "$state"

for n in $names; do
  grep -Eq "^127\.0\.0\.1[[:space:]].*[[:space:]]$n([[:space:]]|\$)" /etc/hosts || echo "127.0.0.1 $n" >> /etc/hosts
done

cd "$state"
if [ ! -f ca.crt ] || [ ! -f ca.key ]; then
  rm -f server.*
  openssl req -x509 -new -newkey rsa:2048 -nodes -sha256 -days 3650 -keyout ca.key -out ca.crt \
    -subj "/CN=FenteRix stand-in local CA $(date +%Y%m%d%H%M%S)-$$" \
    -addext "basicConstraints=critical,CA:TRUE" -addext "keyUsage=critical,keyCertSign,cRLSign" 2>/dev/null
fi
if [ ! -f server.pfx ]; then
  openssl req -new -newkey rsa:2048 -nodes -keyout server.key -out server.csr -subj "/CN=ws.smsgateway.example" 2>/dev/null
  printf 'basicConstraints=CA:FALSE\nkeyUsage=critical,digitalSignature,keyEncipherment\nextendedKeyUsage=serverAuth\nsubjectAltName=DNS:ws.smsgateway.example,DNS:ws.sms-gateway.example\n' > server.ext
  openssl x509 -req -in server.csr -CA ca.crt -CAkey ca.key -CAcreateserial -sha256 -days 825 -extfile server.ext -out server.crt 2>/dev/null
  # Mono reads PKCS#12 with SHA1/3DES, not openssl 3's default AES/PBKDF2.
  openssl pkcs12 -export -in server.crt -inkey server.key -certfile ca.crt -out server.pfx -passout pass:stand-in \
    -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1
  chmod 600 ca.key server.key server.pfx
fi

dest=/usr/local/share/ca-certificates/fenterix-standin-ca.crt
ski() { openssl x509 -in "$1" -noout -ext subjectKeyIdentifier 2>/dev/null | tail -1 | tr -d ' :' | tr a-f A-F; }
if ! cmp -s ca.crt "$dest"; then
  # cert-sync only adds: drop a CA this script made before from Mono's store.
  [ -f "$dest" ] && old=$(ski "$dest") && [ -n "$old" ] && rm -f /usr/share/.mono/certs/Trust/ski-"$old"*.cer
  mkdir -p "$(dirname "$dest")"
  cp ca.crt "$dest"
  update-ca-certificates >/dev/null
fi
# Mono's store (cert-sync) must hold the CA too; sync it if the hook did not.
ski=$(ski ca.crt)
if ! ls /usr/share/.mono/certs/Trust/ 2>/dev/null | grep -q "$ski"; then
  cert-sync /etc/ssl/certs/ca-certificates.crt >/dev/null
fi
