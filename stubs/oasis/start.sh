#!/bin/bash
# Starts the stand-in for the Oasis REST stats API (Server.vb) on https port 443, as root.
# Makes a local CA and a certificate for both API host names at run time (no key is committed),
# has the system and Mono trust that CA, maps both host names to this machine in /etc/hosts and
# starts the server in the background. Running it again restarts it. The certificates, pid and log
# stay in $STATE, so every checkout on this machine shares one trusted CA.
set -e
cd "$(dirname "$0")"
HOSTS="api.statsfeed.example api-dev.statsfeed.example"
STATE=/var/lib/oasis-stand-in
CERTS=$STATE/certs
LISTENER="$HOME/.config/.mono/httplistener"

dotnet build -nologo -v q OasisStub.vbproj -o bin/server

if ! openssl x509 -checkend 86400 -noout -in "$CERTS/server.pem" >/dev/null 2>&1; then
  mkdir -p "$CERTS"
  openssl req -x509 -newkey rsa:2048 -nodes -days 30 -subj "/CN=Oasis stand-in CA $(date +%s)" \
    -keyout "$CERTS/ca.key" -out "$CERTS/ca.pem" 2>/dev/null
  openssl req -newkey rsa:2048 -nodes -subj "/CN=api.statsfeed.example" \
    -keyout "$CERTS/server.key" -out "$CERTS/server.csr" 2>/dev/null
  printf 'subjectAltName=DNS:%s\nextendedKeyUsage=serverAuth\n' "${HOSTS// /,DNS:}" > "$CERTS/ext.cnf"
  openssl x509 -req -in "$CERTS/server.csr" -CA "$CERTS/ca.pem" -CAkey "$CERTS/ca.key" -CAcreateserial \
    -days 30 -extfile "$CERTS/ext.cnf" -out "$CERTS/server.pem" 2>/dev/null
fi
if ! cmp -s "$CERTS/ca.pem" /usr/local/share/ca-certificates/oasis-stand-in-ca.crt; then
  cp "$CERTS/ca.pem" /usr/local/share/ca-certificates/oasis-stand-in-ca.crt
  update-ca-certificates >/dev/null
fi
mkdir -p "$LISTENER"
openssl x509 -in "$CERTS/server.pem" -outform DER -out "$LISTENER/443.cer"
openssl rsa -in "$CERTS/server.key" -outform PVK -pvk-none -out "$LISTENER/443.pvk" 2>/dev/null

[ -z "$(tail -c1 /etc/hosts)" ] || echo >> /etc/hosts
for h in $HOSTS; do
  grep -qE "^127\.0\.0\.1[[:space:]].*\b$h\b" /etc/hosts || echo "127.0.0.1 $h" >> /etc/hosts
done

if [ -f $STATE/server.pid ] && kill "$(cat $STATE/server.pid)" 2>/dev/null; then
  while kill -0 "$(cat $STATE/server.pid)" 2>/dev/null; do sleep 0.2; done
fi
nohup mono bin/server/OasisStub.exe > $STATE/server.log 2>&1 &
echo $! > $STATE/server.pid
until grep -q listening $STATE/server.log; do
  kill -0 "$(cat $STATE/server.pid)" 2>/dev/null || { cat $STATE/server.log; exit 1; }
  sleep 0.2
done
cat $STATE/server.log
