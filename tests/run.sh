#!/usr/bin/env bash
# Builds everything and runs the tests under Mono and Xvfb. The printer stand-in must be up
# (stubs/printer.sh start) for the printing tests.
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all PDF_OUT=${PDF_OUT:-/tmp/valrevia-pdf}
dotnet build ValreVia.slnx -nologo -v q -clp:ErrorsOnly
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
rc=0
timeout 1200 xvfb-run -a -s "-screen 0 1024x768x24" mono "$runner" tests/bin/Debug/net48/Tests.dll -noappdomain -parallel none -xml tests/bin/results.xml "$@" || rc=$?
python3 -c "import sys,xml.etree.ElementTree as E; a=E.parse(sys.argv[1]).getroot().find('assembly'); print(f\"{a.get('passed')} passed, {a.get('failed')} failed, {a.get('skipped')} skipped\")" tests/bin/results.xml || true
exit $rc
