#!/usr/bin/env bash
# Runs examples/Example against the SQL Server stand-in (fresh data folder, the library's schema,
# on the port and login in the example's Config.xml). Closing the message and the form ends it,
# and the stand-in with it. Uses Xvfb where there is no display.
set -euo pipefail
cd "$(dirname "$0")"
need=()
for p in mono-complete xvfb xauth libgdiplus; do dpkg -s "$p" >/dev/null 2>&1 || need+=("$p"); done
if [ ${#need[@]} -gt 0 ]; then apt-get update -qq; DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null; fi

dotnet build examples/Example/Example.vbproj -nologo -v q -clp:ErrorsOnly
dotnet build stubs/SqlServer/SqlServer.vbproj -nologo -v q -clp:ErrorsOnly
data=$(mktemp -d)
dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll 14330 "$data" sa 'Example#1' src/Schema.sql > "$data/sql.log" 2>&1 &
sql_pid=$!
trap 'kill $sql_pid 2>/dev/null; rm -rf "$data"' EXIT
for _ in $(seq 50); do grep -q listening "$data/sql.log" && break; sleep 0.2; done

cd examples/Example/bin/Debug/net48
export MONO_IOMAP=all
if [ -n "${DISPLAY:-}" ]; then mono Example.exe; else xvfb-run -a mono Example.exe; fi
