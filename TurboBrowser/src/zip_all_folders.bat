#!/bin/sh
# Zips $2 (a folder's "*.*") into the zip $1, with its subfolders and their paths.
"C:/Program Files/WinZip/WZZIP.EXE" -rp "$1" "$2"
