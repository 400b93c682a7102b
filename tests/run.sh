#!/usr/bin/env bash
# Builds the solution, starts the SQL Server stand-in (stubs/SqlServer) on a free port, runs every
# NUnit test assembly under Mono and Xvfb, stops the stand-in and prints "N passed, N failed".
set -u
cd "$(dirname "$0")/.."
dotnet build GARVOVAN.sln -c Release -nologo -v q -clp:ErrorsOnly || exit 1
work=$(mktemp -d)
if [ -f stubs/SqlServer/SqlServer.csproj ]; then
  port=$(python3 -c 'import socket; s = socket.socket(); s.bind(("127.0.0.1", 0)); print(s.getsockname()[1])')
  dotnet stubs/SqlServer/bin/Release/net10.0/SqlServer.dll "$port" "$work/db" > "$work/sqlserver.log" 2>&1 &
  pid=$!
  trap 'kill $pid 2>/dev/null' EXIT
  export GARVOVAN_SQL_PORT=$port
  for i in $(seq 50); do (echo > /dev/tcp/127.0.0.1/$port) 2>/dev/null && break; sleep 0.2; done
fi
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/nunit.consolerunner/3.16.3/tools/nunit3-console.exe"
MONO_IOMAP=all xvfb-run -a mono "$runner" tests/*/bin/Release/net48/*Tests.dll --agents=1 --noheader --result="$work/TestResult.xml"
rc=$?
python3 - "$work/TestResult.xml" "$rc" <<'PY'
import sys, xml.etree.ElementTree as ET
try:
    run = ET.parse(sys.argv[1]).getroot()
    passed, failed = int(run.get('passed')), int(run.get('failed'))
except Exception:
    passed, failed = 0, 1
print(f'{passed} passed, {failed} failed')
sys.exit(1 if failed or sys.argv[2] != '0' else 0)
PY
