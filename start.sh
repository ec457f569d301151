#!/usr/bin/env bash
# Starts APKit under Xvfb with what it reaches on this machine (servers.sh); the vendor's server
# address (the ServerIP setting) is pointed at 127.0.0.1 in the built configuration.
set -uo pipefail
cd "$(dirname "$0")"
dotnet build APKit.sln -nologo -v quiet || exit 1
. ./servers.sh
bin=001_APKit/src/bin/Debug/net48
sed -i 's|<value>203.0.113.10</value>|<value>127.0.0.1</value>|' "$bin/APKit.exe.config"
(cd "$bin" && MONO_IOMAP=all xvfb-run -a mono APKit.exe)
