-- Prosody (Debian's XMPP server) config for ElmeTro's partner messaging, on loopback only.
-- It stands in for the vendor's chat server: the program's XMPP host and domain point at
-- "localhost", and each company logs in with plain authentication (no TLS on loopback).
-- Start: stubs/prosody/start.sh  (state, log and pid live under /tmp/elmetro-prosody)
-- Account: prosodyctl --config <this file> register <user> localhost <password>

local base = "/tmp/elmetro-prosody"

run_as_root = true
prosody_user = "root"
pidfile = base .. "/prosody.pid"
data_path = base .. "/data"
certificates = base .. "/certs" -- empty: no TLS here
log = { info = base .. "/prosody.log"; error = base .. "/prosody.err" }

interfaces = { "127.0.0.1" }
c2s_interfaces = { "127.0.0.1" }
c2s_ports = { 5222 }
local_interfaces = { "127.0.0.1" }

admins = { }
modules_enabled = {
    "roster";
    "saslauth";
    "disco";
    "ping";
    "posix";
}
-- Only client connections: no server-to-server, no TLS, no rate limits.
modules_disabled = { "s2s"; "tls"; "limits" }

c2s_require_encryption = false
allow_unencrypted_plain_auth = true
authentication = "internal_plain"
storage = "internal"
c2s_stanza_size_limit = 1024 * 1024

VirtualHost "localhost"
