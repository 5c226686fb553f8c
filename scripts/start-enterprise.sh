#!/usr/bin/env bash
# Starts the Enterprise edition: the central server's stand-in (stubs/EnterpriseServer) on
# 127.0.0.1:$ENTERPRISE_PORT (default 8095) and the IxleVo add-in (103) with the Enterprise
# container (117) in the host example, on the local IxleVo database:
#
#   scripts/start-enterprise.sh [WORKBOOK] [STEP...]
#
# WORKBOOK and the steps are the host example's (see the README). The server keeps its data file
# (users, roles, companies, applications) in build/enterprise/EnterpriseData.json, copied from
# stubs/EnterpriseServer when that one is newer; users MANAGER/manager and CLERK/clerk. The host runs in
# the IxleVo installation (build/ixlevo) as EnterpriseHost.exe, whose configuration names the
# Enterprise container (ContainerAssembly) and the server's address (EnterpriseServiceUrl). Its
# profile is build/enterprise-home. The server stops when the host ends.
set -euo pipefail
cd "$(dirname "$0")/.."
root=$PWD
port="${ENTERPRISE_PORT:-8095}"
[ -f build/ixlevo/Prilelia.Excelerator.Enterprise.dll ] || dotnet build 117_PrileliaExceleratorEnterprise/src/PrileliaExceleratorEnterprise.vbproj -nologo -v q -clp:ErrorsOnly
[ -f build/ixlevo/VelveRel.dll ] || dotnet build 103_VelveRel/src/VelveRel.vbproj -nologo -v q -clp:ErrorsOnly
[ -f build/ixlevo/Prilelia.EnterpriseServer.StandIn.exe ] || dotnet build stubs/EnterpriseServer/EnterpriseServer.csproj -nologo -v q -clp:ErrorsOnly
[ -f build/app/ExcelHost.exe ] || dotnet build stubs/ExcelHost/ExcelHost.vbproj -nologo -v q -clp:ErrorsOnly
scripts/ixlevo-db.sh start >/dev/null
mkdir -p build/enterprise
cp -u stubs/EnterpriseServer/EnterpriseData.json build/enterprise/
mono --debug build/ixlevo/Prilelia.EnterpriseServer.StandIn.exe build/enterprise/EnterpriseData.json "$port" > build/enterprise/server.log 2>&1 &
server=$!
trap 'kill $server 2>/dev/null || true' EXIT
for _ in $(seq 150); do grep -q "stand-in at" build/enterprise/server.log 2>/dev/null && break; kill -0 $server 2>/dev/null || break; sleep 0.2; done
grep -q "stand-in at" build/enterprise/server.log || { cat build/enterprise/server.log; echo "The Enterprise server stand-in did not start." >&2; exit 1; }
cp build/app/ExcelHost.exe build/ixlevo/EnterpriseHost.exe
cat > build/ixlevo/EnterpriseHost.exe.config <<XML
<?xml version="1.0" encoding="utf-8"?>
<configuration>
  <configSections>
    <sectionGroup name="applicationSettings" type="System.Configuration.ApplicationSettingsGroup, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089">
      <section name="VelveRel.My.MySettings" type="System.Configuration.ClientSettingsSection, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089" />
    </sectionGroup>
  </configSections>
  <startup>
    <supportedRuntime version="v4.0" sku=".NETFramework,Version=v4.8" />
  </startup>
  <appSettings>
    <add key="Spring.Data.DbProvider:System.Data.SqlClient" value="TSqlOnMariaDb" />
    <add key="EnterpriseServiceUrl" value="http://127.0.0.1:$port/Enterprise" />
  </appSettings>
  <applicationSettings>
    <VelveRel.My.MySettings>
      <setting name="ContainerAssembly" serializeAs="String"><value>Prilelia.Excelerator.Enterprise</value></setting>
    </VelveRel.My.MySettings>
  </applicationSettings>
</configuration>
XML
export XAUTHORITY="${XAUTHORITY:-$HOME/.Xauthority}"
export HOME="$root/build/enterprise-home"
mkdir -p "$HOME"
host=(mono --debug build/ixlevo/EnterpriseHost.exe build/ixlevo/VelveRel.dll Prilelia_Excelerator_Sage1000_Enterprise_SharedAddin.AddinModule "$@")
status=0
if [ -n "${DISPLAY:-}" ]; then
  "${host[@]}" || status=$?
else
  xvfb-run -a -s "-screen 0 1280x1024x24" "${host[@]}" || status=$?
fi
cat build/enterprise/server.log
exit $status
