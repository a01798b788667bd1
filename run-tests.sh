#!/usr/bin/env bash
# Builds the library, its tests, the stand-ins and the example, then runs the tests under Mono inside Xvfb.
# Installs the Debian packages it needs when they are missing.
set -euo pipefail
cd "$(dirname "$0")"

need=()
for p in mono-complete xvfb xauth libgdiplus openssl; do
  dpkg -s "$p" >/dev/null 2>&1 || need+=("$p")
done
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null
fi

dotnet build tests/EVTAROUtil.Tests/EVTAROUtil.Tests.vbproj -nologo -v q -clp:ErrorsOnly
dotnet build stubs/SqlServer/SqlServer.vbproj -nologo -v q -clp:ErrorsOnly
dotnet build stubs/ErrorService/ErrorService.vbproj -nologo -v q -clp:ErrorsOnly
dotnet build examples/Example/Example.vbproj -nologo -v q -clp:ErrorsOnly

# The SQL Server stand-in on a free loopback port, with a fresh data folder and the library's schema.
data=$(mktemp -d)
free_port() { python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1",0)); print(s.getsockname()[1])'; }
export EVT_SQL_PORT=$(free_port)
export EVT_SQL_USER=sa EVT_SQL_PASSWORD='Stand-in#1'
dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll "$EVT_SQL_PORT" "$data/sql" "$EVT_SQL_USER" "$EVT_SQL_PASSWORD" src/Schema.sql > "$data/sql.log" 2>&1 &
sql_pid=$!
# The error service stand-in: the proxy setting points the report's address at it.
err_port=$(free_port)
export EVT_ERR_DIR="$data/reports" http_proxy="http://127.0.0.1:$err_port"
dotnet stubs/ErrorService/bin/Debug/net10.0/ErrorService.dll "$err_port" "$EVT_ERR_DIR" > "$data/err.log" 2>&1 &
err_pid=$!
trap 'kill $sql_pid $err_pid 2>/dev/null; rm -rf "$data"' EXIT
for _ in $(seq 50); do grep -q listening "$data/sql.log" && grep -q listening "$data/err.log" && break; sleep 0.2; done

out=tests/EVTAROUtil.Tests/bin/Debug/net48
export MONO_IOMAP=all
set +e
(cd "$out" && xvfb-run -a mono xunit.console.exe EVTAROUtil.Tests.dll -noappdomain -xml results.xml)
rc=$?
set -e
if [ -f "$out/results.xml" ]; then
  passed=$(grep -o 'passed="[0-9]*"' "$out/results.xml" | head -1 | tr -dc 0-9)
  failed=$(grep -o 'failed="[0-9]*"' "$out/results.xml" | head -1 | tr -dc 0-9)
  echo "tests: ${passed} passed, ${failed} failed"
fi
exit $rc
