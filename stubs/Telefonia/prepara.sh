#!/bin/sh
# Stand-in set-up (not the real thing): makes, once, a local test CA and a certificate for the
# SMS gateway's host, signed by it, for ServidorTelefonia.exe to serve TLS with, and adds the CA
# to Mono's certificate store for this user (cert-sync --user). Files go to stubs/Telefonia/certs.
set -e
cd "$(dirname "$0")"
mkdir -p certs && cd certs
[ -f servidor.pfx ] && exit 0
openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=CA de teste Ralbeza $(date +%s)" -keyout ca.key -out ca.crt
openssl req -newkey rsa:2048 -nodes -subj "/CN=www.mpgateway.com" -keyout servidor.key -out servidor.csr
printf 'subjectAltName=DNS:www.mpgateway.com\nextendedKeyUsage=serverAuth\n' > ext.cnf
openssl x509 -req -in servidor.csr -CA ca.crt -CAkey ca.key -CAcreateserial -days 3650 -extfile ext.cnf -out servidor.crt
openssl pkcs12 -export -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1 -passout pass: -inkey servidor.key -in servidor.crt -out servidor.pfx
cert-sync --user ca.crt
