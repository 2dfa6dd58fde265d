#!/usr/bin/env bash
# Starts the site on 127.0.0.1:8080: Mono's ASP.NET FastCGI server for the web root 002_part/src, behind nginx.
set -e
cd "$(dirname "$0")"
root="$PWD/002_part/src"
[ -f "$root/bin/App.dll" ] || dotnet build "$root/App.vbproj"
[ -f "$root/App_Data/gwyks.db" ] || sqlite3 "$root/App_Data/gwyks.db" < "$root/App_Data/gwyks.sql"
MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$root" /socket=tcp:127.0.0.1:9000 &
trap 'kill $!' EXIT
nginx -p "$root/" -c "$PWD/nginx.conf"
