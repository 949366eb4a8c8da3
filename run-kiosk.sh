#!/usr/bin/env bash
# Starts the kiosk (out/bin/RALVENEX.exe) with what it needs here: the two databases, made from the
# schema and sample menu when missing; AP7.ini in out/DAT; the Windows folders it names (C:\APClient,
# C:\Image, C:\CTK), which MONO_IOMAP=all finds as C:/... under its working folder; the LINE Pay
# bridge's stand-in as C:\CTK\CTK.EXE; and the device stand-in. It needs a display: on a machine
# without one, run it under xvfb-run.
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
out=$root/out
mkdir -p "$out/DAT" "$out/DB" "$out/bin/C:/APClient" "$out/bin/C:/Image" "$out/bin/C:/CTK"
for db in BKSQL BK35MENU; do
    if [ ! -f "$out/DB/$db.db" ]; then
        sqlite3 "$out/DB/$db.db" < "$root/RALVENEX/DB/schema.sql"
        sqlite3 "$out/DB/$db.db" < "$root/RALVENEX/DB/sample.sql"
    fi
done
cp "$root/stubs/ctk/ctk.py" "$out/bin/C:/CTK/CTK.EXE"
[ -f "$out/DAT/AP7.ini" ] || cp "$root/RALVENEX/DAT/AP7.ini" "$out/DAT/AP7.ini"
python3 "$root/stubs/devices/devices.py" "$out/bin" < /dev/null &
devices=$!
trap 'kill $devices 2>/dev/null' EXIT
sleep 1
cd "$out/bin"
LD_PRELOAD=$out/stubs/libptyioctl.so MONO_IOMAP=all mono RALVENEX.exe
