#!/bin/sh
# Opens My Computer in Explorer.
explorer.exe ::{20D04FE0-3AEA-1069-A2D8-08002B30309D}
