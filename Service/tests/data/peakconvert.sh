#!/bin/sh
# import utility of the tests: -f format -i input -o output; copies the peak list, fails on *fail*
while [ $# -gt 0 ]; do case "$1" in -i) IN="$2"; shift;; -o) OUT="$2"; shift;; esac; shift; done
case "$IN" in *fail*) exit 3;; esac
cp "$IN" "$OUT"
