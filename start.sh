#!/usr/bin/env bash
# Starts JalveTec as its users do, with terminal, SQL Server instance and cashier on the command
# line, in the folder work/, where C:/SierraDocs/Pdv holds EvoCfg.dat and the log and
# C:/PelviLor/RelaySinPantallas/StunnelIC2 the stand-in stunnel.conf (MONO_IOMAP=all lets the
# program's Windows paths stand). The stand-ins of stubs/ run while it does. With no DISPLAY it runs
# under Xvfb.
set -eu
cd "$(dirname "$0")"
dotnet build src/JalveTec.vbproj
root=$(pwd)
trap '"$root/stubs/services.sh" stop' EXIT
stubs/services.sh start
mkdir -p "work/C:/SierraDocs/Pdv/BradaDex" "work/C:/PelviLor/RelaySinPantallas/StunnelIC2"
[ -f "work/C:/PelviLor/RelaySinPantallas/StunnelIC2/stunnel.conf" ] || cp stubs/stunnel.conf "work/C:/PelviLor/RelaySinPantallas/StunnelIC2/"
# Mono 6.8's MONO_IOMAP maps a Windows path when a file is opened, but not in File.Exists or
# Directory.Exists; links under the Windows names let those find EvoCfg.dat and the log folder.
ln -sfn "C:/SierraDocs/Pdv/EvoCfg.dat" 'work/C:\SierraDocs\Pdv\EvoCfg.dat'
ln -sfn "C:/SierraDocs/Pdv/BradaDex" 'work/C:\SierraDocs\Pdv\BradaDex'
cd work
run=(); [ -n "${DISPLAY:-}" ] || run=(xvfb-run -a -s "-screen 0 1280x1024x24")
MONO_IOMAP=all "${run[@]}" mono ../src/bin/Debug/net48/JalveTec.exe 00 127.0.0.1,1433 1071
