#!/bin/bash
# Monta a pasta do produto a partir do que `dotnet build Ponto4.slnx` gerou: o servidor e o ClienteGPRS
# na pasta, o ComunicacaoPrimmeAcesso na subpasta ComunicacaoPrimmeAcesso/ (ele procura o banco uma pasta
# acima), o banco psec.dat criado do esquema psec.sql (se ainda não existe) e, no Mono, o valor de registro
# HKEY_USERS\.DEFAULT\Control Panel\International\sShortDate que o servidor lê ao ser criado.
# Uso: ./produto.sh [pasta]   (padrão: ./produto)
set -e
raiz=$(cd "$(dirname "$0")" && pwd)
destino=$(mkdir -p "${1:-$raiz/produto}" && cd "${1:-$raiz/produto}" && pwd)
# o ClienteGPRS traz uma cópia do servidor: o do 003 vai por último e fica
[ -d "$raiz"/002_ClienteGPRS/src/bin/Debug ] && cp -r "$raiz"/002_ClienteGPRS/src/bin/Debug/. "$destino"/
cp -r "$raiz"/003_Ponto4Online/src/bin/Debug/. "$destino"/
if [ -d "$raiz"/001_ComunicacaoPrimmeAcesso/src/bin/Debug ]; then
    mkdir -p "$destino"/ComunicacaoPrimmeAcesso
    cp -r "$raiz"/001_ComunicacaoPrimmeAcesso/src/bin/Debug/. "$destino"/ComunicacaoPrimmeAcesso/
fi
[ -f "$destino"/psec.dat ] || sqlite3 "$destino"/psec.dat < "$raiz"/003_Ponto4Online/src/psec.sql
registro=$(mktemp --suffix=.cs)
echo 'Microsoft.Win32.Registry.SetValue(@"HKEY_USERS\.DEFAULT\Control Panel\International", "sShortDate", "dd/MM/yyyy");' > "$registro"
csharp "$registro"
rm -f "$registro"
echo "Pasta do produto: $destino"
