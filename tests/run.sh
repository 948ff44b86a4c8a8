#!/usr/bin/env bash
# Installs what is missing, builds, starts the sample PostgreSQL and runs all tests.
set -euo pipefail
cd "$(dirname "$0")/.."
PKGS="mono-devel libmono-system-windows-forms4.0-cil libmono-i18n4.0-all xvfb xauth fonts-ipafont-gothic postgresql-client"
MISSING=$(for p in $PKGS; do dpkg -s "$p" >/dev/null 2>&1 || echo "$p"; done)
if [ -n "$MISSING" ]; then
  SUDO=; [ "$(id -u)" = 0 ] || SUDO=sudo
  $SUDO apt-get update -q
  DEBIAN_FRONTEND=noninteractive $SUDO apt-get install -y -q $MISSING
fi
dotnet build tests/renriTix.Tests.vbproj -c Release -nologo -v q
bash tests/sample-db.sh start
trap 'bash tests/sample-db.sh stop' EXIT
RUNNER="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
set +e
xvfb-run -a -s "-screen 0 1280x1024x24" mono "$RUNNER" tests/bin/Release/net48/renriTix.Tests.dll \
  -parallel none -noshadow 2>&1 | tee /tmp/renritix-tests.log
RC=${PIPESTATUS[0]}
set -e
# The closing line in the plain form: "N passed, N failed".
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' /tmp/renritix-tests.log |
  awk '{ print "tests: " ($1-$2-$3-$4) " passed, " ($2+$3) " failed, " $4 " skipped" }'
exit "$RC"
