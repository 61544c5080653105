#!/bin/bash
# Builds every part, every stand-in in stubs/ and the tests, then runs every test.
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
for mk in stubs/*/Makefile; do [ -f "$mk" ] && make -s -C "$(dirname "$mk")"; done
for p in stubs/*/*.vbproj */src/*.vbproj examples/*/*.vbproj; do
  [ -f "$p" ] && dotnet build -nologo -v q "$p"
done
rc=0
for t in tests/*/*.vbproj; do
  dotnet test -nologo "$t" || rc=1
done
exit $rc
