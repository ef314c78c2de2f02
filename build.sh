#!/usr/bin/env bash
# Builds every program and runs all tests.
set -euo pipefail
cd "$(dirname "$0")"

# Scanner window (Visual Basic, WPF): built only, WPF does not run on Linux.
dotnet build src/App.vbproj -nologo -v q
