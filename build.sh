#!/usr/bin/env bash
# Builds every program and runs all tests.
set -euo pipefail
cd "$(dirname "$0")"

# Scanner window (Visual Basic, WPF): built only, WPF does not run on Linux.
dotnet build src/App.vbproj -nologo -v q
# Its start page, as the generated code names it, must be a resource of App.exe.
page=$(sed -n 's/.*StartupUri = New System.Uri("\([^"]*\)".*/\1/p' src/obj/Debug/net48/BELLERO/Application.g.vb)
strings -el src/obj/Debug/net48/App.g.resources | grep -qix "${page%.xaml}.baml" || { echo "start page $page is not in App.exe"; exit 1; }

# Space game (MonoGame): the game with its placeholder content, then its tests, which run the game
# in a virtual display with the sound going nowhere.
dotnet build src/GartaTix/GartaTix.csproj -nologo -v q
ALSOFT_DRIVERS=null xvfb-run -a -s "-screen 0 1024x768x24" dotnet test tests/GameTests/GameTests.csproj -nologo -v q
# Map editor (C#, Windows Forms, net48): the test project builds src/BELLERO/BELLERO.csproj; the
# test runs under Mono with a display (Xvfb) and MONO_IOMAP=all for the editor's backslash paths.
# A load error would stop it at a modal box, hence the timeout. The tests share the editor's static
# rules and map size, so they run one at a time. Mono keeps the file dialogs' last folder in the
# home folder; a folder left there by an earlier run and since deleted opens the dialogs on the
# desktop instead, so the tests get a home of their own.
dotnet build tests/EditorTests/EditorTests.csproj -nologo -v q
XUNIT="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
HOME="$(mktemp -d)" MONO_IOMAP=all timeout 300 xvfb-run -a -n $((200 + RANDOM % 700)) -s "-screen 0 1280x1024x24" \
    mono "$XUNIT" tests/EditorTests/bin/Debug/net48/EditorTests.dll -parallel none
