#!/bin/bash
# Lays out run/ with softupdate.exe beside mp3download 1.0.0.0 and run/site, an update site whose
# newest version is 2.0.0.0; serves it with the stand-in server and starts softupdate on $DISPLAY.
set -e
cd "$(dirname "$0")"
dotnet build tests/tests.vbproj >/dev/null
out=tests/bin/Debug/net48
rm -rf run && mkdir -p run/site/Update
cp $out/softupdate.exe $out/1.0.0.0/mp3download.exe run/
cp $out/2.0.0.0/mp3download.exe run/site/Update/
printf '2.0.0.0 版本说明：\r\n修正了下载错误。\r\n' > run/site/Update.txt
mono $out/UpdateServer.exe run/site 8181 &
trap "kill $!" EXIT
for i in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/8181) 2>/dev/null && break; sleep 0.2; done
cd run
PATH="$PWD/../stubs:$PATH" MONO_IOMAP=all http_proxy=http://127.0.0.1:8181 mono softupdate.exe
