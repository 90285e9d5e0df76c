#!/bin/bash
# Stand-in for WinRAR.exe, which BNeedsBackup runs as "WinRAR.exe x -o+ ARCHIVE FOLDER": extracts
# ARCHIVE (a zip) into FOLDER with unzip, overwriting, after turning the Windows paths that it is
# given (backslashes, a drive letter as a folder of the working directory) into this machine's.
if [ "$1" != x ] || [ "$2" != -o+ ] || [ $# -ne 4 ]; then
  echo "usage: WinRAR.exe x -o+ ARCHIVE FOLDER" >&2
  exit 1
fi
exec unzip -o -q "${3//\\//}" -d "${4//\\//}"
