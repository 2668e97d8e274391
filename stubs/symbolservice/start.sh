#!/usr/bin/env bash
# Starts the symbol-service stand-in (symbol_server.py) in the background, as root: points
# www.symbolservice.example at 127.0.0.1 in /etc/hosts, makes a self-signed certificate for that
# name, has the machine and Mono trust it, and listens on 80 (http) and 443 (https).
# Prints the server's process id. The record file is $SYMBOL_RECORD (default /tmp/symbolservice-requests.txt).
set -euo pipefail
HERE=$(cd "$(dirname "$0")" && pwd)
NAME=www.symbolservice.example
STATE=/var/lib/symbolservice-standin
grep -q " $NAME\$" /etc/hosts || echo "127.0.0.1 $NAME" >> /etc/hosts
if [ ! -f "$STATE/cert.pem" ]; then
  mkdir -p "$STATE"
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=$NAME" -addext "subjectAltName=DNS:$NAME" \
    -keyout "$STATE/key.pem" -out "$STATE/cert.pem" 2>/dev/null
  cp "$STATE/cert.pem" /usr/local/share/ca-certificates/symbolservice-standin.crt
  update-ca-certificates >/dev/null 2>&1
  cert-sync --quiet /etc/ssl/certs/ca-certificates.crt >/dev/null
fi
python3 "$HERE/symbol_server.py" --cert "$STATE/cert.pem" --key "$STATE/key.pem" \
  --record "${SYMBOL_RECORD:-/tmp/symbolservice-requests.txt}" >/dev/null 2>&1 &
echo $!
for _ in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/443) 2>/dev/null && exit 0; sleep 0.1; done
echo "symbol-service stand-in did not start" >&2; exit 1
