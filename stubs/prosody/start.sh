#!/bin/bash
# Starts Debian's prosody in the background with ElmeTro's loopback config (stubs/prosody/prosody.cfg.lua).
# Idempotent: does nothing when it is already listening on 127.0.0.1:5222.
# Usage: stubs/prosody/start.sh            start (waits until the port answers)
#        stubs/prosody/start.sh stop       stop the one it started
# Accounts: prosodyctl --config "$(dirname "$0")/prosody.cfg.lua" register USER localhost PASSWORD
set -u
here="$(cd "$(dirname "$0")" && pwd)"
cfg="$here/prosody.cfg.lua"
base=/tmp/elmetro-prosody
mkdir -p "$base/data" "$base/certs"

listening() { (exec 3<>/dev/tcp/127.0.0.1/5222) 2>/dev/null; }

if [ "${1:-}" = "stop" ]; then
    [ -f "$base/prosody.pid" ] && kill "$(cat "$base/prosody.pid")" 2>/dev/null
    exit 0
fi

if listening; then exit 0; fi
if ! command -v prosody >/dev/null; then
    echo "prosody is not installed (apt-get install -y prosody)" >&2; exit 1
fi
nohup prosody -F --config "$cfg" >>"$base/stdout.log" 2>&1 </dev/null &
for _ in $(seq 1 50); do
    if listening; then exit 0; fi
    sleep 0.2
done
echo "prosody did not start; see $base/prosody.log and $base/stdout.log" >&2
exit 1
