#!/usr/bin/env bash
# Test data: makes the test signing certificates and puts them into Mono's CurrentUser\My store,
# the stand-in for the USB token (see README). "GarbeVik Test" has its private key; "GarbeVik NoKey"
# is added without one.
set -e
dir=$(mktemp -d)
cd "$dir"
openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -keyout key.pem -out cert.pem \
  -subj "/CN=GarbeVik Test/UID=MST:0101234567" 2>/dev/null
openssl x509 -in cert.pem -outform DER -out cert.cer
openssl pkcs12 -export -in cert.pem -inkey key.pem -out cert.pfx -passout pass:test \
  -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1
openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -keyout nokey.pem -out nokey.pem.crt \
  -subj "/CN=GarbeVik NoKey/UID=MST:0109999999" 2>/dev/null
openssl x509 -in nokey.pem.crt -outform DER -out nokey.cer
rm -rf ~/.config/.mono/certs/My ~/.config/.mono/keypairs
certmgr -add -c My cert.cer >/dev/null
certmgr -importKey -c -p test My cert.pfx >/dev/null
certmgr -add -c My nokey.cer >/dev/null
rm -rf "$dir"
