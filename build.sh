#!/usr/bin/env bash
# Builds every program and runs all tests.
set -euo pipefail
cd "$(dirname "$0")"

# Scanner window (Visual Basic, WPF): built only, WPF does not run on Linux.
dotnet build src/App.vbproj -nologo -v q

# Space game (MonoGame): the game with its placeholder content, then its tests, which run the game
# in a virtual display with the sound going nowhere.
dotnet build src/GartaTix/GartaTix.csproj -nologo -v q
ALSOFT_DRIVERS=null xvfb-run -a -s "-screen 0 1024x768x24" dotnet test tests/GameTests/GameTests.csproj -nologo -v q
