#!/usr/bin/env bash
# Builds every part and runs all tests against a fresh, empty schema.
set -eo pipefail
cd "$(dirname "$0")/.."
bash start.sh --fresh --services
export LANG=pt_BR.UTF-8 MONO_IOMAP=all DOTNET_CLI_UI_LANGUAGE=en
dotnet build Distribuidora.slnx -nologo -v q
timeout 2400 xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test tests/Distribuidora.Tests --no-build --blame-hang-timeout 120s --blame-hang-dump-type none 2>&1 | tee /tmp/elrivo-test.log
grep -E '^(Passed|Failed)!' /tmp/elrivo-test.log | sed -E 's/.*Failed: *([0-9]+), Passed: *([0-9]+).*/\2 passed, \1 failed/'
