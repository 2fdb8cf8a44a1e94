#!/usr/bin/env bash
# Starts TORREVAN as the POS that hosts it does, against the SQL Server stand-in.
#   ./run.sh items | employees | matrix | history   one screen on the sample database SAMPLEDB
#   ./run.sh DBName MStPk VertID EditionShortName ProdName EmpID COMPID DIVIID LOCAID IsItServiceUser IsGSTupdateTemplate
#   ./run.sh test                                   builds everything and runs the tests
set -e
ROOT=$(cd "$(dirname "$0")" && pwd)
PORT=${SQLSTUB_PORT:-14330}
DATA=${SQLSTUB_DATA:-$ROOT/stubs/SqlServer/data}
OUT=$ROOT/src/bin/Debug/net48
export MONO_IOMAP=all

start_sqlserver() {
  (echo > /dev/tcp/127.0.0.1/$PORT) 2>/dev/null && return 0
  dotnet build "$ROOT/stubs/SqlServer" -nologo -v q >/dev/null
  nohup dotnet "$ROOT/stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll" --port "$PORT" --data "$DATA" \
    --script "$ROOT/src/database.sql" > "${TMPDIR:-/tmp}/sqlserver-stand-in.log" 2>&1 &
  for i in $(seq 1 100); do (echo > /dev/tcp/127.0.0.1/$PORT) 2>/dev/null && return 0; sleep 0.3; done
  echo "SQL Server stand-in did not start" >&2; exit 1
}

# The registry value that initializeConnectionObject reads: the folder of localdata.ini.
write_registry() {
  local key=$HOME/.mono/registry/CurrentUser/software/evvevo
  mkdir -p "$key"
  printf '<values>\n<value name="RPOS7PATH"\ntype="string">%s</value>\n<value name="RPOSPATH"\ntype="string">%s</value>\n</values>\n' \
    "$ROOT/src" "$ROOT/src" > "$key/values.xml"
}

case "$1" in
  items)     set -- SAMPLEDB 1 1 PRO RPOS7 1 1 1 1 0 0 ;;
  employees) set -- SAMPLEDB 109 1 PRO RPOS7 1 1 1 1 0 0 ;;
  matrix)    set -- SAMPLEDB -1 1 PRO RPOS7 1 1 1 1 0 0 ;;
  history)   set -- SAMPLEDB -2 1 PRO RPOS7 1 1 1 1 0 0 ;;
  test)
    dotnet build "$ROOT/tests/TORREVAN.Tests.vbproj" -nologo -v q
    start_sqlserver
    # The tests run in a home of their own, where Mono keeps its registry and the file dialog's last folder.
    RUNNER=${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe
    export HOME=$(mktemp -d)
    write_registry
    export SQLSTUB_PORT=$PORT
    if [ -z "$DISPLAY" ]; then
      Xvfb :99 -screen 0 1280x1024x24 >/dev/null 2>&1 & export DISPLAY=:99; sleep 1
      openbox >/dev/null 2>&1 & sleep 1
    fi
    rm -f "$ROOT/tests/results.xml" "$DATA"/TESTDB.*
    set +e
    timeout 2400 mono "$RUNNER" "$ROOT/tests/bin/Debug/net48/TORREVAN.Tests.dll" -noappdomain -parallel none -xml "$ROOT/tests/results.xml"
    rc=$?
    set -e
    [ -f "$ROOT/tests/results.xml" ] || exit 1
    python3 - "$ROOT/tests/results.xml" <<'PY'
import sys, xml.etree.ElementTree as ET
a = ET.parse(sys.argv[1]).getroot().find('assembly')
print(f"{a.get('passed')} passed, {a.get('failed')} failed, {a.get('skipped')} skipped")
PY
    exit $rc ;;
esac
[ $# -eq 11 ] || { sed -n 2,5p "$0"; exit 2; }
dotnet build "$ROOT/src" -nologo -v q >/dev/null
start_sqlserver
write_registry
cd "$OUT"
# Mono names another process after its runtime binary, not after its program, and the matrix
# screen counts the processes named TORREVAN: so the program runs on a copy of mono named so.
[ -x TORREVAN ] || cp "$(readlink -f "$(command -v mono)")" TORREVAN
exec ./TORREVAN TORREVAN.exe "$@"
