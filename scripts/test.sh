#!/bin/bash
# Builds the whole solution, starts the services the tests need, runs every test assembly
# under Mono with xunit.runner.console, stops the services and prints the totals.
set -u
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
ROOT=$(pwd)
dotnet build Courts.slnx -nologo -v q || { echo "build failed"; echo "0 passed, 1 failed"; exit 1; }
# The database stand-in and the site (the HTTP tests read the site at http://127.0.0.1:$PORT/).
export PORT=${PORT:-8090}
bash scripts/start.sh || { bash scripts/start.sh stop; echo "start failed"; echo "0 passed, 1 failed"; exit 1; }
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
mkdir -p .run
status=0
for dll in tests/*/bin/Debug/net48/*.Tests.dll; do
  [ -f "$dll" ] || continue
  name=$(basename "$dll" .dll)
  # Mono's timer thread may hang the runner as it unloads the tests' domain, before the results
  # are written: a runner that has not ended in time runs the assembly once more.
  for try in 1 2; do
    timeout -k 10 400 mono "$runner" "$dll" -noshadow -xml ".run/$name.xml"; rc=$?
    [ $rc -eq 124 ] || [ $rc -eq 137 ] || break
    echo "$name: the runner did not end; once more"
  done
  [ $rc -eq 0 ] || status=1
done
bash scripts/start.sh stop
python3 - <<'PY'
import glob, xml.etree.ElementTree as ET
p = f = 0
for x in glob.glob('.run/*.Tests.xml'):
    for a in ET.parse(x).getroot().iter('assembly'):
        p += int(a.get('passed', 0)); f += int(a.get('failed', 0)) + int(a.get('errors', 0))
print(f"{p} passed, {f} failed")
PY
exit $status
