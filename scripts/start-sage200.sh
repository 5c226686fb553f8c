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
set -euo pipefail
cd "$(dirname "$0")/.."
root=$PWD
[ -f build/app/PeltaTo.dll ] || dotnet build 134_PeltaTo/src/PeltaTo.vbproj -nologo -v q -clp:ErrorsOnly
[ -f build/app/ExcelHost.exe ] || dotnet build stubs/ExcelHost/ExcelHost.vbproj -nologo -v q -clp:ErrorsOnly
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
  exec "${host[@]}"
else
  exec xvfb-run -a -s "-screen 0 1280x1024x24" "${host[@]}"
fi
