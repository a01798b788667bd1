#!/usr/bin/env bash
# Builds the library and its tests, then runs the tests under Mono inside Xvfb.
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
