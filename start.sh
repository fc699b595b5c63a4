#!/usr/bin/env bash
# Builds what is needed and starts DalreLia under Mono, inside its own network namespaces (its
# discovery broadcasts never leave them), with the SQL Server stand-in beside it and device
# stand-ins on the other side of a private veth link. Everything stops when the program exits.
# Data: $DALRELIA_DATA (default ~/.dalrelia): db/ for the databases, devices/ for the devices.
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
# Mono takes number and date formats from LANG; C or POSIX would show prices with the generic sign
case "${LANG:-C}" in C|C.*|POSIX) export LANG=en_AU.UTF-8 ;; esac
data=${DALRELIA_DATA:-$HOME/.dalrelia}
mkdir -p "$data/db" "$data/devices"
dotnet build DalreLia.slnx -nologo -v q -clp:ErrorsOnly || exit 1
pids=()
cleanup() {
  for p in "${pids[@]}"; do kill "$p" 2>/dev/null; done
  wait 2>/dev/null
  ip netns del dl_app 2>/dev/null; ip netns del dl_dev 2>/dev/null
}
trap cleanup EXIT INT TERM
ip netns del dl_app 2>/dev/null; ip netns del dl_dev 2>/dev/null
ip netns add dl_app && ip netns add dl_dev || exit 1
ip link add dl_a type veth peer name dl_d
ip link set dl_a netns dl_app; ip link set dl_d netns dl_dev
ip -n dl_app addr add 10.231.0.1/24 dev dl_a; ip -n dl_dev addr add 10.231.0.2/24 dev dl_d
for n in dl_app dl_dev; do ip -n $n link set lo up; done
ip -n dl_app link set dl_a up; ip -n dl_dev link set dl_d up
# SQL Server stand-in: server 127.0.0.1,14330 in the program's namespace
ip netns exec dl_app dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll 14330 "$data/db" >"$data/sql.log" 2>&1 &
pids+=($!)
# Device stand-ins: type, ID, name, sync port, data folder (scans: write "code,location,count" lines to devices/<name>.scans)
while read -r type id name port; do
  mkdir -p "$data/devices/$name"; touch "$data/devices/$name.scans"
  ip netns exec dl_dev dotnet stubs/Device/bin/Debug/net10.0/DeviceStandIn.dll "$type" "$id" "$name" "$port" "$data/devices/$name" "$data/devices/$name.scans" </dev/null >"$data/devices/$name.log" 2>&1 &
  pids+=($!)
done <<'DEVICES'
StocktakeScanner 11111111-1111-1111-1111-000000000001 Scanner1 7001
StocktakeScannerV2 11111111-1111-1111-1111-000000000002 Scanner2 7002
ShelfLabelPrinterV2 11111111-1111-1111-1111-000000000003 Printer2 7003
PriceCheckKiosk 11111111-1111-1111-1111-000000000004 Kiosk1 7004
CombinedStocktakeShelfLabel 11111111-1111-1111-1111-000000000005 Combined1 7005
DEVICES
exe=002_DalreLia/src/bin/Debug/net48/DalreLia.exe
if [ -z "${DISPLAY:-}" ]; then
  # No display: a virtual one, with trayer as its system tray so the tray icon can be used
  n=50; while [ -e /tmp/.X11-unix/X$n ]; do n=$((n + 1)); done
  Xvfb :$n -screen 0 1280x900x24 -nolisten tcp >/dev/null 2>&1 &
  pids+=($!); export DISPLAY=:$n; sleep 1
  echo "display $DISPLAY"
fi
command -v trayer >/dev/null && { trayer --edge top --align right --widthtype pixel --width 200 --height 32 >/dev/null 2>&1 & pids+=($!); }
ip netns exec dl_app env DISPLAY="$DISPLAY" MONO_IOMAP=all LANG="$LANG" mono "$exe"
