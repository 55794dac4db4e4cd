#!/bin/bash
# Starts EasyCity under Mono: builds where needed, lets the stand-in in stubs/ lay sounds\ and
# karten\ into the program folder where they are missing, and runs easycity.exe.
set -e
cd "$(dirname "$0")"
dotnet build stubs/Datenanleger/Datenanleger.vbproj -nologo -v q > /dev/null
Ordner=src/bin/Debug/net48
export MONO_IOMAP=all LANG=de_DE.UTF-8
# Where the C library lacks the German locale, X input methods fail and Mono crashes on keys
# such as the Apps key; the map needs no input method.
export MONO_WINFORMS_XIM_STYLE=disabled
Anzeige=()
[ -n "$DISPLAY" ] || Anzeige=(xvfb-run -a)
if [ ! -d "$Ordner/sounds" ] || [ ! -d "$Ordner/karten" ]; then
  "${Anzeige[@]}" mono stubs/Datenanleger/bin/Debug/net48/Datenanleger.exe "$Ordner"
fi
cd "$Ordner"
exec "${Anzeige[@]}" mono easycity.exe
