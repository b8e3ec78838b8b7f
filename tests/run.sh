#!/usr/bin/env bash
# Installs what the machine lacks, builds, and runs every test under Xvfb with a HOME of the run's
# own and a window manager, inside a network namespace where 127.0.0.0-127 answer and 127.0.0.128-255 do not (NG pings).
set -euo pipefail
cd "$(dirname "$0")/.."
pkgs="mono-complete libgdiplus xvfb xauth openbox iproute2"
dpkg -s $pkgs >/dev/null 2>&1 || { apt-get update && apt-get install -y $pkgs; }
dotnet build tests/ixroRia.Tests.vbproj
runner=~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
ns=ixroria-test
ip netns del $ns 2>/dev/null || true
ip netns add $ns
trap 'ip netns del $ns' EXIT
ip netns exec $ns ip link set lo up
ip netns exec $ns ip route del local 127.0.0.0/8 dev lo table local
ip netns exec $ns ip route add local 127.0.0.0/25 dev lo table local
# openbox, a window manager, lets the window be minimized and maximized as on a desktop.
HOME=$(mktemp -d) ip netns exec $ns xvfb-run -a sh -c 'openbox & sleep 1; mono "$0" "$@"' \
    "$runner" tests/bin/Debug/net48/ixroRia.Tests.dll "$@"
