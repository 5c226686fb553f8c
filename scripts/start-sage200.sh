#!/usr/bin/env bash
# Starts the Sage 200 add-in (134, ProgId Prilelia_Excelerator_Sage200_SharedAddin.AddinModule) in
# the host example, on the Sage 200 stand-in and its demo company:
#
#   scripts/start-sage200.sh [WORKBOOK] [STEP...]
#
# WORKBOOK and the steps are the host example's (see the README); without a workbook a new one is
# opened. The run keeps its own profile under build/sage200/home (the add-in's settings, module
# order and saved login, and the registry value that names the Sage 200 client folder for 070's
# AssemblyResolver), the demo company in build/sage200/company.json and reports in
# build/sage200/Reports. It uses the display in DISPLAY, or a virtual one (Xvfb) when there is none.
# The licence service and CRM service stand-ins run beside it on 127.0.0.1 (ports LICENCE_PORT,
# default 44390, and CRM_PORT, default 8093), and the host's appSettings point the add-in at them.
set -euo pipefail
cd "$(dirname "$0")/.."
root=$PWD
[ -f build/app/PeltaTo.dll ] || dotnet build 134_PeltaTo/src/PeltaTo.vbproj -nologo -v q -clp:ErrorsOnly
[ -f build/app/ExcelHost.exe ] || dotnet build stubs/ExcelHost/ExcelHost.vbproj -nologo -v q -clp:ErrorsOnly
[ -f build/app/Prilelia.LicenceService.StandIn.exe ] || dotnet build stubs/LicenceService/LicenceService.csproj -nologo -v q -clp:ErrorsOnly
[ -f build/app/Prilelia.CrmService.StandIn.exe ] || dotnet build stubs/CrmService/CrmService.csproj -nologo -v q -clp:ErrorsOnly
licence_port="${LICENCE_PORT:-44390}"; crm_port="${CRM_PORT:-8093}"
mono build/app/Prilelia.LicenceService.StandIn.exe "$licence_port" >/dev/null 2>&1 & licence_pid=$!
mono build/app/Prilelia.CrmService.StandIn.exe build/app/CrmData.json "$crm_port" >/dev/null 2>&1 & crm_pid=$!
trap 'kill $licence_pid $crm_pid 2>/dev/null' EXIT
python3 - "$licence_port" <<'PY'
import re, sys
path = "build/app/ExcelHost.exe.config"
config = open(path).read()
settings = ('<appSettings><add key="LicenceServiceUrl" value="https://127.0.0.1:%s/AppService4/PrileliaLicenceService.svc" />'
            '<add key="IgnoreSslErrors" value="True" /></appSettings>' % sys.argv[1])
config = re.sub(r"<appSettings>.*?</appSettings>", "", config, flags=re.S)
open(path, "w").write(config.replace("</configuration>", settings + "</configuration>"))
PY
export SAGE200_DATA_FILE="${SAGE200_DATA_FILE:-$root/build/sage200/company.json}"
export SAGE200_REPORT_FOLDER="${SAGE200_REPORT_FOLDER:-$root/build/sage200/Reports}"
export XAUTHORITY="${XAUTHORITY:-$HOME/.Xauthority}"
export HOME="$root/build/sage200/home"
registry="$HOME/.mono/registry/CurrentUser/software/sage/mms"
mkdir -p "$registry"
cat > "$registry/values.xml" <<XML
<values>
<value name="ClientInstallLocation" type="string">$root/build/app/</value>
</values>
XML
host=(mono --debug build/app/ExcelHost.exe build/app/PeltaTo.dll Prilelia_Excelerator_Sage200_SharedAddin.AddinModule "$@")
if [ -n "${DISPLAY:-}" ]; then
  "${host[@]}"
else
  xvfb-run -a -s "-screen 0 1280x1024x24" "${host[@]}"
fi
