#!/bin/bash
# Starts one of the programs here as its users run it, from run/<program>/: under Xvfb with a
# window manager (Form1 works on its Activated event) and MONO_IOMAP=all (both programs reach
# files beside themselves through paths with backslashes).
# BNeedsBackup: the vendor's stand-ins are started and the folder holds old BNeedsNew.exe and
# BNeeds_Installation.exe. CloudMapping: the example is made in the folder "sqlserver" beside it.
set -e
cd "$(dirname "$0")"
program=${1:?usage: run.sh BNeedsBackup|CloudMapping}
dotnet build BNeeds.sln -nologo -v q
folder=$PWD/run/$program
rm -rf "$folder" && mkdir -p "$folder"
case $program in
  BNeedsBackup)
    cp 001_BNeedsBackup/src/bin/Debug/net48/* "$folder"
    echo "old BNeedsNew" > "$folder/BNeedsNew.exe"
    echo "old BNeeds_Installation" > "$folder/BNeeds_Installation.exe"
    bash stubs/vendor/start.sh "$folder" ;;
  CloudMapping)
    cp 002_CloudMapping/src/bin/Debug/net48/* "$folder"
    bash stubs/sqlserver/example/make-example.sh "$folder/sqlserver" ;;
  *) echo "usage: run.sh BNeedsBackup|CloudMapping" >&2; exit 2 ;;
esac
cd "$folder"
xvfb-run -a bash -c "matchbox-window-manager -use_titlebar no & MONO_IOMAP=all mono $program.exe"
