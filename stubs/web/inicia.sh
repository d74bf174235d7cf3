#!/bin/bash
# Starts Debian's nginx as the stand-in for the agent's web API and downloads server, on
# 127.0.0.1:8089, with nginx.conf of this folder. Run again, it stops the one it started and starts
# it anew.
set -e
AQUI="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
NGINX="$(command -v nginx || echo /usr/sbin/nginx)"
PID=/tmp/agente-nginx/nginx.pid
mkdir -p /tmp/agente-nginx
ANTIGO="$(cat "$PID" 2>/dev/null || true)"
if [ -n "$ANTIGO" ] && grep -qs nginx "/proc/$ANTIGO/cmdline"; then
    kill -QUIT "$ANTIGO"
    while kill -0 "$ANTIGO" 2>/dev/null; do sleep 0.1; done
fi
# As root the workers would run as nobody, who may not read this folder.
USUARIO=""
[ "$(id -u)" = 0 ] && USUARIO="user root;"
"$NGINX" -p "$AQUI" -c "$AQUI/nginx.conf" -e /tmp/agente-nginx/erro.log -g "$USUARIO"
