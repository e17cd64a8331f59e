#!/usr/bin/env bash
# ./album.sh test     installs what is missing, builds both parts and runs every test
# ./album.sh desktop  starts the desktop album (on a display; Xvfb when there is none)
# ./album.sh web      starts the web album and prints its address
set -euo pipefail
cd "$(dirname "$0")"

install() {
    local missing=()
    for p in mono-complete mono-fastcgi-server4 nginx xvfb sqlite3 curl; do
        dpkg -s "$p" >/dev/null 2>&1 || missing+=("$p")
    done
    if [ ${#missing[@]} -gt 0 ]; then
        apt-get update
        DEBIAN_FRONTEND=noninteractive apt-get install -y --no-install-recommends "${missing[@]}"
    fi
}

display() {
    if [ -z "${DISPLAY:-}" ]; then
        Xvfb :99 -screen 0 1024x768x24 >/dev/null 2>&1 &
        export DISPLAY=:99
        sleep 2
    fi
}

# The SQL Server stand-in on the database web/App_Data/Fotos.db (a new one gets web/Fotos.sql),
# fastcgi-mono-server4 and nginx, all on loopback.
web() {
    dotnet build web/Album_Fotos.csproj
    dotnet build stubs/SqlServer/SqlServer.csproj
    mkdir -p web/App_Data
    [ -f web/App_Data/Fotos.db ] || sqlite3 web/App_Data/Fotos.db < web/Fotos.sql
    mono stubs/SqlServer/bin/SqlServer.exe web/App_Data/Fotos.db 1433 >web/App_Data/sqlserver.log 2>&1 &
    fastcgi-mono-server4 /applications=/:"$PWD/web/" /socket=tcp:127.0.0.1:9000 >web/App_Data/fastcgi.log 2>&1 &
    nginx -p "$PWD/web/" -c nginx.conf
    for _ in $(seq 60); do
        curl -sf -o /dev/null http://127.0.0.1:8080/Default.aspx && break
        sleep 1
    done
    echo "Web album: http://127.0.0.1:8080/Default.aspx"
}

case "${1:-}" in
    test)
        install
        display
        web
        dotnet test tests/Desktop/Desktop.Tests.vbproj
        dotnet test tests/Web/Web.Tests.csproj
        ;;
    desktop)
        display
        dotnet build src/App.vbproj
        mono src/bin/App.exe
        ;;
    web)
        web
        wait
        ;;
    *)
        echo "usage: $0 test|desktop|web" >&2
        exit 2
        ;;
esac
