#!/bin/sh
# The tests' network, run as `unshare -nm sh .ci/netsandbox.sh COMMAND...`: a private network namespace
# with loopback and a veth pair carrying 10.199.0.1/24 (a Hub's broadcasts stay there), and /sys of
# that namespace, where Mono reads whether an interface is up.
ip link set lo up
ip link add evtera0 type veth peer name evtera1
ip addr add 10.199.0.1/24 dev evtera0
ip link set evtera1 up
ip link set evtera0 up
mount -t sysfs sysfs /sys
exec "$@"
