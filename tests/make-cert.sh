#!/usr/bin/env bash
# Test data: makes the test signing certificates and puts them into Mono's CurrentUser\My store,
# the stand-in for the USB token (see README). "GarbeVik Test" has its private key; "GarbeVik NoKey"
# is added without one.
set -e
dir=$(mktemp -d)
cd "$dir"
# Mono pairs the key with its certificate only when D is as long as the modulus and DP, DQ and
# InverseQ half as long; a key with a shorter one (a few in a hundred) is made again.
until [ -f key.pem ] && openssl rsa -in key.pem -text -noout | awk '
  /^[a-zA-Z]/ { n = $1 }
  /^ / { gsub(/[ :]/, ""); h[n] = h[n] $0 }
  END { for (k in h) { sub(/^(00)+/, "", h[k]); l[k] = length(h[k]) }
        m = l["modulus:"]
        exit !(l["privateExponent:"] == m && 2 * l["exponent1:"] == m && 2 * l["exponent2:"] == m && 2 * l["coefficient:"] == m) }'
do
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -keyout key.pem -out cert.pem \
    -subj "/CN=GarbeVik Test/UID=MST:0101234567" 2>/dev/null
done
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
