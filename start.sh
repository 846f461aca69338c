#!/bin/bash
# Starts the screensaver as Windows does, with its switch: /s (or none), /c, or /p HWND. The ad
# service stand-in serves AD_GIF (else the blank ad that the build ships) on 127.0.0.1:AD_PORT
# (else 8731), and the program's config file points the ad service's client at it.
ad=$(realpath "${AD_GIF:-$(dirname "$0")/src/TormeRixVer2Ad.gif}")
cd "$(dirname "$0")"
program=src/bin/Debug/net48/TormeRixScreensaver
port=${AD_PORT:-8731}
mono stubs/AdService/bin/Debug/net48/AdService.exe "$port" "$ad" &
service=$!
for _ in $(seq 50); do (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null && break; sleep 0.1; done
sed "s|</configuration>|  <appSettings>\n    <add key=\"TormeRixWeb.TormeRixWebService\" value=\"http://127.0.0.1:$port/WebService/ScreensaverWebService.asmx\" />\n  </appSettings>\n</configuration>|" \
    "$program.exe.config" > "$program.scr.config"
MONO_IOMAP=all LD_LIBRARY_PATH="$PWD/stubs" stubs/bin/TormeRixScreensaver.scr "$program.scr" "$@"
kill "$service"
