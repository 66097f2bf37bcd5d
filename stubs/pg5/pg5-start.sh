#!/usr/bin/env bash
# Stand-in for PG5, the host that starts NG-MScan 2 as its add-on: this does PG5's part and no
# more. It writes PG5Global.ini (AppsDir) under the folder named by $Public, puts the PCD driver
# (bin/libScommDll52.so as ScommDll52.dll) in AppsDir, makes a project folder with NGMScan.ngms
# and a _System.sy5 naming the M-Bus channels given as CHANNEL:DB (default 1:4000), and starts
# the program from AppsDir with PG5=22105 and the project's settings file.
#   usage: PG5_DIR=/tmp/pg5 stubs/pg5/pg5-start.sh [1:4000 [2:4001]]
# The controller's M-Bus lines are the driver stand-in's (stubs/saia/ScommDll52.c), e.g.
# PCD_MBUS_4000=1:COM1; run under Xvfb with MONO_IOMAP=all (README).
set -e
bin=$(cd "$(dirname "$0")/../../bin" && pwd)
dir=${PG5_DIR:-/tmp/pg5}
mkdir -p "$dir/Public/SBC/PG5 V2.2.1xx/LocalDir" "$dir/Apps" "$dir/Project"
dir=$(cd "$dir" && pwd -P)
export Public=$dir/Public
printf '[Global]\r\nAppsDir=%s\r\n' "$dir/Apps" > "$Public/SBC/PG5 V2.2.1xx/LocalDir/PG5Global.ini"
cp "$bin/libScommDll52.so" "$dir/Apps/ScommDll52.dll"
: > "$dir/Project/_System.sy5"
for c in "${@:-1:4000}"; do
    printf 's.mbus.chan%s.gatewaydb DB - %s\r\n' "${c%%:*}" "${c#*:}" >> "$dir/Project/_System.sy5"
done
[ -e "$dir/Project/NGMScan.ngms" ] || : > "$dir/Project/NGMScan.ngms"
cd "$dir/Apps"
exec mono "$bin/NGMScan.exe" PG5=22105 "$dir/Project/NGMScan.ngms"
