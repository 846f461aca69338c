#!/bin/sh
# Builds the program, the stand-ins and the tests, and runs the tests on the X display in DISPLAY.
set -e
cd "$(dirname "$0")"
make -C stubs
MONO_IOMAP=all LD_LIBRARY_PATH="$PWD/stubs" dotnet test tests
