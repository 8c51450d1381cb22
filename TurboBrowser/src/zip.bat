#!/bin/sh
# Adds the files listed in zipfiles.lst (written by TurboBrowser in the current folder) to the zip $1.
"C:/Program Files/WinZip/WZZIP.EXE" "$1" @zipfiles.lst
