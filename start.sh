#!/usr/bin/env bash
# Starts one part as its users run it, with the stand-ins it needs: ./start.sh 004
# Device paths in the code ("\Program Files\...", "\windows\...") resolve under MONO_IOMAP=all from
# the root of the file system, so the part's data files are placed there first.
set -e
root=$(cd "$(dirname "$0")" && pwd)
export MONO_IOMAP=all LANG=C LD_LIBRARY_PATH=$root/stubs/lib FONTCONFIG_FILE=$root/fonts.conf
run=$(mktemp -d)
trap 'kill $(jobs -p) 2>/dev/null || true; rm -rf "$run"' EXIT
out() { echo "$root/$1/bin/Debug/net48"; }
place() { mkdir -p "$2"; cp "$1" "$2/"; }
# new Bitmap(path) reads through libgdiplus, which MONO_IOMAP does not reach: there the device
# path is a file name, backslashes and all, in the working folder.
literal() { cp "$1" "$2"; }
maps() { export http_proxy=http://127.0.0.1:8123; mono "$(out stubs/MapService)/MapService.exe" 8123 & sleep 1; }
# A pty for serial port COMn, with a partner command on its other end.
port() { export COREDLL_$1=$run/$1; socat pty,link=$run/$1,raw,echo=0 exec:"$2" & sleep 1; }
receiver() { port $1 "mono $(out stubs/GpsReceiver)/GpsReceiver.exe $(out stubs/GpsReceiver)/track.txt"; }
# The SQL Server CE database lives in the device folder; the publisher database in stubs/SqlServerCe.
# SQL Server: the stand-in on 127.0.0.1:1433. Integrated Security signs in through GSSAPI's NTLM
# mechanism (Debian's gss-ntlmssp), which takes this user's Windows-style identity from NTLM_USER_FILE.
sqlserver() {
  printf 'FRONTEND:%s:northwind\n' "$(id -un)" > "$run/ntlm-user"; export NTLM_USER_FILE=$run/ntlm-user
  mono "$(out stubs/SqlServer)/SqlServer.exe" & sleep 1
}
excel() { sqlserver; mono "$(out stubs/Excel/ExcelHost)/ExcelHost.exe" "$(out $1)/$2" 2; }
sqlce() { mkdir -p "$1"; export SQLCE_PUBLISHER_DB=$root/stubs/SqlServerCe/publisher.db; }
case "$1" in
001) cd "$(out 001_GrafixCF/src)"; literal "$root/001_GrafixCF/src/sample.jpg" '\Program Files\Grafix-CF\sample.jpg'; mono GrafixCF.exe ;;
002) cd "$(out 002_ThreadsCF/src)"; mono ThreadsCF.exe ;;
003) sqlce "/program files/smartdeviceapplication1"; cd "$(out 003_SmartDeviceApplication1/src)"; mono SmartDeviceApplication1.exe ;;
004) place "$root/004_XMLCF/src/latlong.xml" "/Program Files/XML-CF"; cd "$(out 004_XMLCF/src)"; mono XMLCF.exe ;;
005) sqlserver; cd "$(out 005_GDIPlusWritingtoMemory/src)"; mono GDIPlusWritingtoMemory.exe ;;
006) maps; cd "$(out 006_ConnectCF/src)"; mono ConnectCF.exe ;;
007) port COM1 "sed -u s/^/reply-/"; cd "$(out 007_CommCF/src)"; mono CommCF.exe ;;
008) excel 008_ChartDemoCS/src ChartDemoCS.dll ;;
009) sqlce "/program files/CF/Inventory"; cd "$(out 009_Inventory/src)"; mono Inventory.exe ;;
010) cd "$(out 010_CChecker/src)"; mono CChecker.exe ;;
011) maps; for n in 1 2 3 4 5; do receiver COM$n; done
     place "$root/011_GPSBoyCF/src/data/disney.gps" "/Program Files/GPSBoy"
     cd "$(out 011_GPSBoyCF/src)"; mono GPSBoyCF.exe ;;
012) cd "$(out 012_MoreGDI/src)"; mono MoreGDI.exe ;;
013) excel 013_ChartDemoVB/src ChartDemoVB.dll ;;
014) mono "$(out stubs/WebHost)/WebHost.exe" "$root/014_UseToolBar/src" 8080 ;;
015) place "$root/004_XMLCF/src/latlong.xml" /windows; cd "$(out 015_ReadXMLCF/src)"; mono ReadXMLCF.exe ;;
016) cd "$(out 016_MessagingSample/src)"; mono MessagingSample.exe ;;
017) receiver COM5; cd "$(out 017_PPCReadCommPort/src)"; mono PPCReadCommPort.exe ;;
018) maps; cd "$(out 018_GetMap/src)"; literal "$root/018_GetMap/src/Hampton01.bmp" '\windows\Hampton01.bmp'; mono GetMap.exe ;;
*) echo "usage: $0 PART (001 to 018)"; exit 2 ;;
esac
