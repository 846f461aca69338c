#!/bin/sh
# Starts the screensaver as Windows does, with its switch: /s (or none), /c, or /p HWND.
cd "$(dirname "$0")"
MONO_IOMAP=all LD_LIBRARY_PATH="$PWD/stubs" exec stubs/bin/TormeRixScreensaver.scr src/bin/Debug/net48/TormeRixScreensaver.scr "$@"
