#!/bin/bash
# Starts BraveTor against the FTP server of this machine (pyftpdlib on 127.0.0.1:2121, as in
# src/App.config), which serves stubs/ftproot/ with the stand-in VELLABEXDownloader.exe.
# Needs a display: where there is none, run it as `xvfb-run -a ./start.sh`.
set -e
cd "$(dirname "$0")"
dotnet build src/BraveTor.vbproj
dotnet build stubs/VELLABEXDownloader/VELLABEXDownloader.vbproj
cp stubs/VELLABEXDownloader/bin/Debug/net48/VELLABEXDownloader.exe stubs/ftproot/
/usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p 2121 -d stubs/ftproot -u bravetor -P bravetor &
server=$!
trap 'kill $server' EXIT
until (echo > /dev/tcp/127.0.0.1/2121) 2>/dev/null; do sleep 0.2; done
MONO_IOMAP=all mono src/bin/Debug/net48/BraveTor.exe
