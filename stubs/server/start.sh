#!/usr/bin/env bash
# Starts the server stand-in (server.py) on 127.0.0.1:443 in the background, with a fresh
# database from seed.sql. Once per machine it makes a test CA and a certificate for the five
# host names, trusts the CA system-wide (Mono's store follows through ca-certificates-mono) and
# maps the names to 127.0.0.1 in /etc/hosts. VERSION sets the program version it reports (254).
set -e
here=$(cd "$(dirname "$0")" && pwd)
state=/var/lib/gartebex-server
names="service.example appserver.example server.example sync-api.example dravivex.example"
mkdir -p "$state"
if [ ! -f "$state/server.crt" ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=GarteBex stand-in CA $(date +%s)" \
    -keyout "$state/ca.key" -out "$state/ca.crt" 2>/dev/null
  openssl req -newkey rsa:2048 -nodes -subj "/CN=service.example" \
    -keyout "$state/server.key" -out "$state/server.csr" 2>/dev/null
  san=$(for n in $names; do printf 'DNS:%s,' "$n"; done)
  printf 'subjectAltName=%s\nextendedKeyUsage=serverAuth\n' "${san%,}" > "$state/ext.cnf"
  openssl x509 -req -in "$state/server.csr" -CA "$state/ca.crt" -CAkey "$state/ca.key" -CAcreateserial \
    -days 825 -extfile "$state/ext.cnf" -out "$state/server.crt" 2>/dev/null
fi
if ! cmp -s "$state/ca.crt" /usr/local/share/ca-certificates/gartebex-stand-in.crt; then
  cp "$state/ca.crt" /usr/local/share/ca-certificates/gartebex-stand-in.crt
  update-ca-certificates >/dev/null 2>&1
fi
grep -q "sync-api.example" /etc/hosts || echo "127.0.0.1 $names" >> /etc/hosts
# An earlier stand-in is ended by the pid it left, and only while that pid is still the stand-in.
pid=$(cat "$state/server.pid" 2>/dev/null || true)
[ -n "$pid" ] && grep -qs server.py "/proc/$pid/cmdline" && kill "$pid" && sleep 0.5
nohup python3 "$here/server.py" "$state/server.db" "$state/server.crt" "$state/server.key" 443 "${VERSION:-254}" \
  > "$state/server.log" 2>&1 &
echo $! > "$state/server.pid"
for i in $(seq 50); do
  python3 -c "import socket; socket.create_connection(('127.0.0.1', 443), 1)" 2>/dev/null && exit 0
  sleep 0.1
done
echo "server stand-in did not start; see $state/server.log" >&2
exit 1
