#!/usr/bin/env python3
"""STAND-IN for the update server (update-server.example) and the certificate's host
(updates.contoso.example), which can't be had here: serves FOLDER as static files, over HTTPS on
127.0.0.1:443 with the certificate that setup.sh made.
Usage: update_server.py FOLDER"""
import functools
import http.server
import ssl
import sys

CERT = "/usr/local/share/ca-certificates/rxconnect-stub.crt"
KEY = "/etc/ssl/private/rxconnect-stub.key"

handler = functools.partial(http.server.SimpleHTTPRequestHandler, directory=sys.argv[1])
secure = http.server.ThreadingHTTPServer(("127.0.0.1", 443), handler)
context = ssl.SSLContext(ssl.PROTOCOL_TLS_SERVER)
context.load_cert_chain(CERT, KEY)
secure.socket = context.wrap_socket(secure.socket, server_side=True)
print("serving", sys.argv[1], flush=True)
secure.serve_forever()
