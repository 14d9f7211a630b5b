#!/usr/bin/env bash
# For the SMS gateway stand-in: maps sms.example and sqlhost.example to 127.0.0.1 in /etc/hosts,
# makes a certificate for both names where Mono's HttpListener takes it for port 443, and puts it
# into the system's and Mono's trusted stores. Run as root; running it again does no harm.
set -euo pipefail
dir="${XDG_CONFIG_HOME:-$HOME/.config}/.mono/httplistener"
if [ ! -f "$dir/443.cer" ] || [ ! -f "$dir/443.pvk" ]; then
  mkdir -p "$dir"
  tmp=$(mktemp -d)
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=sms.example" \
    -addext "subjectAltName=DNS:sms.example,DNS:sqlhost.example" \
    -keyout "$tmp/key.pem" -out "$tmp/cert.pem" 2>/dev/null
  openssl x509 -in "$tmp/cert.pem" -outform DER -out "$dir/443.cer"
  openssl rsa -in "$tmp/key.pem" -outform PVK -pvk-none -out "$dir/443.pvk" 2>/dev/null
  rm -rf "$tmp"
fi
openssl x509 -inform DER -in "$dir/443.cer" -out /usr/local/share/ca-certificates/sms-example.crt
update-ca-certificates >/dev/null 2>&1
cert-sync --quiet /etc/ssl/certs/ca-certificates.crt
grep -q " sms.example sqlhost.example" /etc/hosts || echo "127.0.0.1 sms.example sqlhost.example" >> /etc/hosts
