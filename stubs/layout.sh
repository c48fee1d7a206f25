#!/bin/sh
# Lays out the sample installation (stubs/drive) afresh as drive C in folder $1, the way Mono sees a
# Windows path from that working folder: each entry named with its whole path (C:\DTS-CAD\bin\...),
# while a folder the programs copy, move or open whole keeps ordinary contents inside. Installs the
# stand-in programs where Mono runs them (/DTS-CAD/...), puts both built programs in INTGR\Bin and
# points their server setting at $2 (SVR0) and $3 (SVR1), by default http://127.0.0.1:8765/. Copies
# them into the server tree $4 (default stubs/server) as the update downloads them from ALL/.
set -e
here=$(cd "$(dirname "$0")" && pwd)
top=$(dirname "$here")
D=$1
SVR0=${2:-http://127.0.0.1:8765/}
SVR1=${3:-$SVR0}
SERVER=${4:-$here/server}
USERC=${USER:-$(id -un)}
rm -rf "$D"
mkdir -p "$D"
cd "$here/drive"
find . -mindepth 1 | sort | while read -r p; do
    rel=${p#./}
    case "/$rel" in */建物def*/*|*/template*/*|*/Manuals/*|*/obsolete_dir/*|/DTS-CAD-VRay/*) continue ;; esac
    win="C:\\$(echo "$rel" | sed "s|/USER/|/$USERC/|; s|/USER$|/$USERC|; s|/|\\\\|g")"
    if [ -d "$p" ]; then
        mkdir "$D/$win"
        case "/$rel" in */建物def*|*/template*|*/Manuals|*/obsolete_dir|/DTS-CAD-VRay) cp -r "$p/." "$D/$win/" ;; esac
    else
        cp -p "$p" "$D/$win"
        case "$rel" in *.exe) mkdir -p "/$(dirname "$rel")" && { cmp -s "$p" "/$rel" || cp -p "$p" "/$rel"; } ;; esac
    fi
done
# working folder of the master decrypt tool: Mono turns the launcher's C:\DTS-CAD\MASTER\ into this path
mkdir -p "$D/C:/DTS-CAD/MASTER\\"
for app in "$top/WindowsFormsApplication5/bin/Debug/net48/MainApp" "$top/WindowsApplication66/bin/Debug/net48/ExtendedApp"; do
    name=$(basename "$app")
    cp "$app.exe" "$D/C:\\DTS-CAD\\INTGR\\Bin\\$name.exe"
    cp "$app.exe" "$SERVER/ALL/$name.exe"
    sed "s|https://www.dist-primary.example/files/|$SVR0|; s|https://www.dist-mirror.example/files/|$SVR1|" "$app.exe.config" > "$D/C:\\DTS-CAD\\INTGR\\Bin\\$name.exe.config"
    cp "$(dirname "$app")"/*.dll "$D/"
done
mkdir -p /DTS-CAD/INTGR/Bin
# Mono looks a folder handed to Process.Start up here too, and runs what it finds: the shell's stand-in
cmp -s "$here/bin/xdg-open" /DTS-CAD/INTGR/Manuals || cp -p "$here/bin/xdg-open" /DTS-CAD/INTGR/Manuals
cmp -s "$D/C:\\DTS-CAD\\INTGR\\Bin\\ExtendedApp.exe" /DTS-CAD/INTGR/Bin/ExtendedApp.exe || cp "$D/C:\\DTS-CAD\\INTGR\\Bin\\ExtendedApp.exe" /DTS-CAD/INTGR/Bin/ExtendedApp.exe
