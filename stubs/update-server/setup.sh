#!/bin/sh
# Setup for the update server stand-in (run once a machine, as root): points the updater's and
# lanbevik's host names at this machine and trusts a throwaway certificate made for them here
# (update-ca-certificates; Debian's ca-certificates-mono hands it on to Mono).
set -e
grep -q "update-server.example" /etc/hosts || echo "127.0.0.1 update-server.example updates.contoso.example" >> /etc/hosts
if [ ! -f /usr/local/share/ca-certificates/rxconnect-stub.crt ]; then
    openssl req -x509 -newkey rsa:2048 -nodes -days 30 -subj "/CN=update-server.example" \
        -addext "subjectAltName=DNS:update-server.example,DNS:updates.contoso.example" \
        -keyout /etc/ssl/private/rxconnect-stub.key -out /usr/local/share/ca-certificates/rxconnect-stub.crt 2>/dev/null
    update-ca-certificates >/dev/null
fi
