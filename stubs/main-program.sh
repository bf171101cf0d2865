#!/bin/sh
# Stub: stands in for the subject's main program Xam10<code>_S.exe, which is not part of this
# project. It records that it was started, and with what arguments, in started.log beside itself.
echo "$(basename "$0") $*" >> "$(dirname "$0")/started.log"
