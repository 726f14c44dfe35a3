#!/usr/bin/env bash
# Starts the stand-in servers on this machine (after the build): the web shop, payments, points,
# photos, promotions and messaging (servidores, port 8095) and ARCA's electronic invoicing (arca, 8089).
# Mails land as .eml files in /tmp/modventas/mails.
cd "$(dirname "$0")/.."
mkdir -p /tmp/modventas/mails
for p in 8095 8089; do fuser -k -n tcp $p >/dev/null 2>&1; done
nohup mono stubs/servidores/bin/Debug/net48/servidores.exe --puerto 8095 --datos /tmp/modventas/servidores.json --clave-handoff clave-handoff-local >/tmp/modventas/servidores.log 2>&1 &
nohup mono stubs/arca/bin/Debug/net48/arca.exe 8089 /tmp/modventas/arca.xml >/tmp/modventas/arca.log 2>&1 &
for p in 8095 8089; do
  for _ in $(seq 30); do (echo > /dev/tcp/127.0.0.1/$p) 2>/dev/null && break; sleep 0.5; done
done
