#!/usr/bin/env bash
# Builds the program, the SQL Server stand-in and the tests, starts the program (./start.sh)
# and runs every test under Mono; ends with "N passed, N failed".
set -e
cd "$(dirname "$0")"
dotnet build -nologo -v q src/App.vbproj
[ -f stubs/SqlServer/SqlServer.vbproj ] && dotnet build -nologo -v q stubs/SqlServer/SqlServer.vbproj
dotnet build -nologo -v q stubs/ServiciosAcceso/ServiciosAcceso.vbproj
dotnet build -nologo -v q tests/Tests.vbproj
./start.sh
RUNNER=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
set +e
(cd tests/bin && MONO_IOMAP=all mono "$RUNNER" Tests.dll -noshadow -xml ../../.run/resultados.xml)
RC=$?
set -e
python3 - <<'PY'
import xml.etree.ElementTree as ET
a = ET.parse(".run/resultados.xml").getroot().find("assembly")
print(f"{int(a.get('passed'))} passed, {int(a.get('failed')) + int(a.get('errors', 0))} failed")
PY
exit $RC
