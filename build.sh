#!/usr/bin/env bash
# Builds both parts of PDFGen (each test project builds its part's PDFGen.exe) and runs each
# part's tests under Mono with the xunit console runner.
set -euo pipefail
cd "$(dirname "$0")"
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
for part in 001_PDFGen 002_PDFGen; do
    dotnet build "$part/tests/PDFGen.Tests.vbproj"
    mono "$runner" "$part/tests/bin/Debug/net48/PDFGen.Tests.dll" -noappdomain
done
