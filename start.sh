#!/usr/bin/env bash
# Starts PostgreSQL and the SQL Server stand-in (stubs/SqlServer), a local FTP server for the
# interface-file upload, then the program. --fresh reloads the empty schema, --sample adds the
# sample data, --services stops before the program.
set -e
cd "$(dirname "$0")"
args=(); services=0
for a in "$@"; do [ "$a" = --services ] && services=1 || args+=("$a"); done
bash stubs/SqlServer/start.sh "${args[@]}"
# ActualizarSistemas uploads to ftp://ftp.example/web/archivos/EJEMPLO/ with the code's user.
grep -q ' ftp.example$' /etc/hosts || echo '127.0.0.1 ftp.example' >> /etc/hosts
if ! (exec 3<>/dev/tcp/127.0.0.1/21) 2>/dev/null; then
  mkdir -p /tmp/elrivo-ftp/web/archivos/EJEMPLO
  nohup /usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p 21 -w -d /tmp/elrivo-ftp \
    -u '<FTP_USER>' -P '<FTP_PASSWORD>' > /tmp/elrivo-ftp.log 2>&1 &
  sleep 1
fi
mkdir -p /tmp/elrivo   # UbicaciónTxt of ElriVo.xml: where the interface files go
[ $services = 1 ] && exit 0
dotnet build Distribuidora/Distribuidora.vbproj -nologo -v q
cd Distribuidora/bin/Debug
export LANG=pt_BR.UTF-8 MONO_IOMAP=all
if [ -n "$DISPLAY" ]; then exec mono Distribuidora.exe; else exec xvfb-run -a -s "-screen 0 1280x1024x24" mono Distribuidora.exe; fi
