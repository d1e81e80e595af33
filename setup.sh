#!/usr/bin/env bash
# Installs what the build, the start and the tests need on a new machine (Debian, as root):
# Mono with its FastCGI server, nginx, PostgreSQL, slapd, the NuGet packages and the npm front-end libraries.
set -e
cd "$(dirname "$0")"
export DEBIAN_FRONTEND=noninteractive
apt-get update -qq
apt-get install -y -qq mono-devel mono-fastcgi-server4 nginx-light postgresql slapd curl >/dev/null
dotnet restore src/App.vbproj >/dev/null
dotnet restore tests/Tests.vbproj >/dev/null
[ -f stubs/SqlServer/SqlServer.vbproj ] && dotnet restore stubs/SqlServer/SqlServer.vbproj >/dev/null
dotnet restore stubs/ServiciosAcceso/ServiciosAcceso.vbproj >/dev/null
npm ci --no-audit --no-fund >/dev/null
mkdir -p src/Js/jquery src/Js/twbs/bootstrap-3.3.5 src/Js/moment
cp node_modules/jquery/dist/jquery.min.js src/Js/jquery/jquery-1.12.3.min.js
cp -r node_modules/bootstrap/dist src/Js/twbs/bootstrap-3.3.5/
cp node_modules/moment/moment.js src/Js/moment/moment.js
mkdir -p src/JsLibs/realPerson
cp stubs/realPerson/* src/JsLibs/realPerson/
echo "Setup done."
