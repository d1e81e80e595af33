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
rm -f .run/resultados.xml
# Mono can hang unloading the tests' domain after the last test: the runner gets a time limit,
# and without its XML the results are counted from its verbose output.
(cd tests/bin && MONO_IOMAP=all timeout -k 10 1200 mono "$RUNNER" Tests.dll -noshadow -verbose -xml ../../.run/resultados.xml) | tee .run/pruebas.log
python3 - <<'PY'
import os, re, sys, xml.etree.ElementTree as ET
if os.path.exists(".run/resultados.xml"):
    a = ET.parse(".run/resultados.xml").getroot().find("assembly")
    passed, failed = int(a.get("passed")), int(a.get("failed")) + int(a.get("errors", 0))
else:
    log = open(".run/pruebas.log", encoding="utf-8", errors="replace").read()
    failed = log.count("[FAIL]")
    passed = log.count("[FINISHED]") - failed
    if not re.search(r"^  Finished: ", log, re.M):
        failed += 1
print(f"{passed} passed, {failed} failed")
sys.exit(1 if failed or not passed else 0)
PY
