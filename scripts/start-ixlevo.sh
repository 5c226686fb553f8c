#!/usr/bin/env bash
# Starts the IxleVo add-in (103, ProgId Prilelia_Excelerator_Sage1000_Enterprise_SharedAddin.AddinModule,
# its container from 137) in the host example, on the local IxleVo database:
#
#   scripts/start-ixlevo.sh [WORKBOOK] [STEP...]
#
# WORKBOOK and the steps are the host example's (see the README). The database is started
# (scripts/ixlevo-db.sh); in the connection dialog its server is the socket
# build/ixlevo-db/mysqld.sock, database, user and password ixlevo. The host runs inside the IxleVo
# installation, build/ixlevo, where the add-in's assemblies and module definitions are, with a
# configuration whose appSetting sends the SQL Server provider the connections name to the
# database's driver. The run keeps its own profile under build/ixlevo-home (the add-in's settings and
# connections). It uses the display in DISPLAY, or a virtual one (Xvfb) when there is none.
set -euo pipefail
cd "$(dirname "$0")/.."
root=$PWD
[ -f build/ixlevo/VelveRel.dll ] || dotnet build 103_VelveRel/src/VelveRel.vbproj -nologo -v q -clp:ErrorsOnly
[ -f build/app/ExcelHost.exe ] || dotnet build stubs/ExcelHost/ExcelHost.vbproj -nologo -v q -clp:ErrorsOnly
scripts/ixlevo-db.sh start >/dev/null
cp build/app/ExcelHost.exe build/ixlevo/
cat > build/ixlevo/ExcelHost.exe.config <<XML
<?xml version="1.0" encoding="utf-8"?>
<configuration>
  <startup>
    <supportedRuntime version="v4.0" sku=".NETFramework,Version=v4.8" />
  </startup>
  <appSettings>
    <add key="Spring.Data.DbProvider:System.Data.SqlClient" value="TSqlOnMariaDb" />
  </appSettings>
</configuration>
XML
export XAUTHORITY="${XAUTHORITY:-$HOME/.Xauthority}"
export HOME="$root/build/ixlevo-home"
mkdir -p "$HOME"
host=(mono --debug build/ixlevo/ExcelHost.exe build/ixlevo/VelveRel.dll Prilelia_Excelerator_Sage1000_Enterprise_SharedAddin.AddinModule "$@")
if [ -n "${DISPLAY:-}" ]; then
  exec "${host[@]}"
else
  exec xvfb-run -a -s "-screen 0 1280x1024x24" "${host[@]}"
fi
