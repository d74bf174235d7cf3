#!/bin/bash
# Puts the stand-in of the host programs (Registra.vb) where the agent looks for them, in an install
# folder (by default /tmp/IxsaTro, the one of the sample office in stubs/web):
#   Lalur/lalur.exe, Fluxo/fluxo.exe, EscritaFiscal/escritafiscal.exe    the systems' silent updaters
#   Agente/Aplicativos/Importacao.UI.Windows.exe, Declaracao.UI.Windows.exe    beside the agent,
#                                                  which is to run from Agente/
#   WinRAR/WinRAR.exe, registered under HKEY_CLASSES_ROOT\WinRAR\Shell\Open\Command in Mono's
#                      registry ($MONO_REGISTRY_PATH, or by default /etc/mono/registry)
# Usage: instala.sh [install folder]
set -e
AQUI="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
PASTA="${1:-/tmp/IxsaTro}"
dotnet build "$AQUI/Registra.vbproj" -nologo -v q >/dev/null
for DESTINO in Lalur/lalur.exe Fluxo/fluxo.exe EscritaFiscal/escritafiscal.exe WinRAR/WinRAR.exe \
    Agente/Aplicativos/Importacao.UI.Windows.exe Agente/Aplicativos/Declaracao.UI.Windows.exe; do
    mkdir -p "$(dirname "$PASTA/$DESTINO")"
    cp "$AQUI/bin/Debug/net48/Registra.exe" "$PASTA/$DESTINO"
done
CHAVE="${MONO_REGISTRY_PATH:-/etc/mono/registry}/ClassesRoot/winrar/shell/open/command"
mkdir -p "$CHAVE"
printf '<values>\n<value name=""\ntype="string">&quot;%s&quot; &quot;%%1&quot;</value>\n</values>\n' "$PASTA/WinRAR/WinRAR.exe" > "$CHAVE/values.xml"
