#!/bin/sh
# user command of the tests: records its arguments; exits with the code named by "exit=N"
echo "$@" >> "$(dirname "$0")/commands.log"
case "$1" in exit=*) exit "${1#exit=}";; esac
