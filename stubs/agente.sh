#!/bin/bash
# Starts the agent program as its users run it, against this machine's stand-ins: nginx for the web
# API and the downloads server, the host programs of stubs/programas in the install folder
# /tmp/IxsaTro, and the agent in /tmp/IxsaTro/Agente with its URLs pointed at nginx, under Xvfb.
# Arguments are handed to the agent (with one, it loads the CNPJ saved before).
set -e
AQUI="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
bash "$AQUI/web/inicia.sh"
dotnet build "$AQUI/../Agente.UI.Windows/AgenteUIWindows.vbproj" -nologo -v q >/dev/null
bash "$AQUI/programas/instala.sh" /tmp/IxsaTro
mkdir -p /tmp/IxsaTro/Agente
cp -r "$AQUI/../Agente.UI.Windows/bin/Debug/net48/." /tmp/IxsaTro/Agente/
sed -i 's#https://[^/"]*#http://127.0.0.1:8089#' /tmp/IxsaTro/Agente/Agente.UI.Windows.exe.config
cd /tmp/IxsaTro/Agente
LANG=pt_BR.UTF-8 MONO_IOMAP=all exec xvfb-run -a -s "-screen 0 1280x800x24" mono Agente.UI.Windows.exe "$@"
