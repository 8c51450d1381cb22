#!/bin/sh
# Opens the recycle bin in Explorer.
explorer.exe ::{645FF040-5081-101B-9F08-00AA002F954E}
