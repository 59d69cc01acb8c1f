#!/bin/sh
# Stand-in for the main program (app_name & ".exe" beside gw100.exe), which Cmd_Continue_Click
# starts with the licence command line: appends the command line it got to main_program.log.
printf '%s\n' "$*" >> "$(dirname "$0")/main_program.log"
