#!/bin/bash
# Starts the services and stand-ins on loopback, then the program under the current display
# (use: xvfb-run -a bash scripts/start.sh, or with a real display). Data of the stand-ins goes to $ELMETRO_DATA.
set -e
cd "$(dirname "$0")/.."
export MONO_IOMAP=all LANG=en_IN.UTF-8
data="${ELMETRO_DATA:-/tmp/elmetro-data}"; mkdir -p "$data"
bash scripts/services.sh
out=ElmeTro/src/bin/Debug/net48
[ -f "$out/ElmeTro.exe" ] || dotnet build ElmeTro.slnx >/dev/null
cfg="$PWD/stubs/prosody/prosody.cfg.lua"
mono stubs/WebApi/bin/Debug/net48/WebApi.exe --data "$data/webapi.json" --prosody-config "$cfg" --register-xmpp >/dev/null || true
(mono stubs/WebApi/bin/Debug/net48/WebApi.exe --data "$data/webapi.json" --port 8085 --probe-port 80 --prosody-config "$cfg" >"$data/webapi.log" 2>&1 &)
(mono stubs/SalesApi/bin/Debug/net48/SalesApi.exe "$data/salesapi.json" 8086 >"$data/salesapi.log" 2>&1 &)
mono stubs/Busy/bin/Debug/net48/Busy.exe demo "$data/busy" >/dev/null || true
sleep 2
export ELMETRO_API_URL=http://127.0.0.1:8085/traveller.aspx ELMETRO_XMPP_HOST=localhost ELMETRO_INTERNET_HOST=127.0.0.1 ELMETRO_SALES_URL=http://127.0.0.1:8086
exec mono "$out/ElmeTro.exe"
