#!/bin/sh
cd "$(dirname "$0")" || cd /d "%~dp0"
net statistics server > sysstat.txt
