#!/bin/sh
# Stand-in for the app.example server: serves this folder (downloads/win_version.txt) over HTTPS
# on port 443 of this machine for the name app.example. Points app.example at 127.0.0.1 in
# /etc/hosts when it is not there yet, makes a self-signed certificate for app.example once and
# has the machine trust it (ca-certificates-mono carries it over to Mono). Run as root.
set -e
cd "$(dirname "$0")"
grep -q '[[:space:]]app\.example\([[:space:]]\|$\)' /etc/hosts || echo '127.0.0.1 app.example' >> /etc/hosts
crt=/usr/local/share/ca-certificates/app.example.crt
key=/etc/ssl/private/app.example.key
if [ ! -f "$crt" ] || [ ! -f "$key" ]; then
    openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj /CN=app.example \
        -addext subjectAltName=DNS:app.example -keyout "$key" -out "$crt" 2>/dev/null
    update-ca-certificates >/dev/null 2>&1
fi
exec python3 -c '
import http.server, ssl, sys
server = http.server.ThreadingHTTPServer(("127.0.0.1", 443), http.server.SimpleHTTPRequestHandler)
context = ssl.SSLContext(ssl.PROTOCOL_TLS_SERVER)
context.load_cert_chain(sys.argv[1], sys.argv[2])
server.socket = context.wrap_socket(server.socket, server_side=True)
server.serve_forever()
' "$crt" "$key"
