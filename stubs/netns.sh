#!/usr/bin/env bash
# STAND-IN for the Ethernet network between the PC and the drives: runs a command inside a network
# (and mount) namespace made for it, with a veth pair: pc0 is the PC's adapter (198.51.100.1/24),
# drives0 carries the drive stand-in's addresses (198.51.100.21-23 and, in another network,
# 203.0.113.5). These are documentation ranges; no traffic leaves the namespace. Needs root.
#   usage: stubs/netns.sh <command> [args...]
set -euo pipefail
if [ "${VFD_NETNS:-}" != 1 ]; then
  exec unshare --net --mount env VFD_NETNS=1 "$0" "$@"
fi
mount -t sysfs sysfs /sys            # so that Mono sees the links' state
ip link set lo up
ip link add pc0 type veth peer name drives0
ip addr add 198.51.100.1/24 dev pc0
for a in 198.51.100.21/24 198.51.100.22/24 198.51.100.23/24 203.0.113.5/24; do
  ip addr add "$a" dev drives0
done
ip link set pc0 up
ip link set drives0 up
exec "$@"
