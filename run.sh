#!/usr/bin/env bash
# Starts the debug editor under Mono: ./run.sh [version]   (version defaults to 7.1)
set -e
cd "$(dirname "$0")"
dotnet build -nologo -v q src
out=$PWD/src/bin/Debug/net48
# A working copy of the stand-in install, so saving never changes the tracked sample.
[ -d "$out/VisualStudio" ] || cp -r stubs/VisualStudio "$out/VisualStudio"
# The stand-in is Visual Studio 7.1; Mono keeps HKLM in folders under MONO_REGISTRY_PATH.
export MONO_REGISTRY_PATH=$out/registry
key=$MONO_REGISTRY_PATH/LocalMachine/software/microsoft/visualstudio/7.1
mkdir -p "$key"
echo "<values><value name=\"InstallDir\" type=\"string\">$out/VisualStudio/Common7/IDE/</value></values>" > "$key/values.xml"
export MONO_IOMAP=all
cd "$out"
exec mono SelreRenSelreRenDebugEditor.exe "$@"
