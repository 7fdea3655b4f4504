#!/bin/sh
# Stand-in for the update site https://copychangedfiles.example: serves version.txt, whose text is
# this script's argument, over HTTPS on port 443 of this machine until it is stopped. Run it as
# root: it makes a certificate for the name and has the system trust it, and points the name at
# 127.0.0.1 in /etc/hosts.
set -e
name=copychangedfiles.example
site=${TMPDIR:-/tmp}/copychangedfiles-update-site
mkdir -p "$site"
cd "$site"
if [ ! -f "/usr/local/share/ca-certificates/$name.crt" ] || ! cmp -s cert.pem "/usr/local/share/ca-certificates/$name.crt"; then
    openssl req -x509 -newkey rsa:2048 -nodes -days 365 -subj "/CN=$name" -addext "subjectAltName=DNS:$name" -keyout key.pem -out cert.pem 2>/dev/null
    cp cert.pem "/usr/local/share/ca-certificates/$name.crt"
    update-ca-certificates >/dev/null 2>&1
fi
grep -q " $name\$" /etc/hosts || echo "127.0.0.1 $name" >> /etc/hosts
printf '%s' "$1" > version.txt
exec openssl s_server -accept 443 -cert cert.pem -key key.pem -WWW
