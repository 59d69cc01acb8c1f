#!/bin/sh
# Stand-in for the updater gw_update beside gw100.exe, which StartUp_FormClosed starts:
# appends a line saying it started to gw_update.log.
echo "gw_update started $(date '+%m/%d/%Y %H:%M:%S')" >> "$(dirname "$0")/gw_update.log"
