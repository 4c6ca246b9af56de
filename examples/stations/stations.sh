#!/bin/sh
# Several stations on this machine, as root: each station is a network namespace joined to a subnet
# by a veth pair, and runs its programs in its own mount namespace where its own folder is
# bind-mounted on ROOT/station (data: share, per-user data: config, pipes: tmp).
# Subnet n is 10.77.n.0/24 on bridge brn in the namespace <prefix>-net, which routes between the
# subnets as 10.77.n.1; station k of the subnet gets 10.77.n.(10+k).
#   stations.sh up ROOT NAME:SUBNET...   e.g. up /tmp/site a:1 b:1 c:2
#   stations.sh run ROOT NAME COMMAND... e.g. run /tmp/site a mono 003_talnelix/src/bin/Debug/net48/talnelix.exe
#   stations.sh down ROOT
# The namespaces are named <prefix>-<name>, the prefix being $EVTERA_NETNS (default "ev").
set -e
cmd=$1 root=$2
shift 2
case $cmd in
up)
    p=${EVTERA_NETNS:-ev}
    mkdir -p "$root/station"
    echo "$p" > "$root/.prefix"
    ip netns add "$p-net"
    ip -n "$p-net" link set lo up
    ip netns exec "$p-net" sysctl -qw net.ipv4.ip_forward=1
    for s in "$@"; do
        name=${s%%:*} n=${s#*:}
        if ! ip -n "$p-net" link show "br$n" >/dev/null 2>&1; then
            ip -n "$p-net" link add "br$n" type bridge
            ip -n "$p-net" addr add "10.77.$n.1/24" dev "br$n"
            ip -n "$p-net" link set "br$n" up
        fi
        k=$(( $(ip -n "$p-net" -o link show master "br$n" | wc -l) + 10 ))
        mkdir -p "$root/$name/share" "$root/$name/config" "$root/$name/tmp"
        ip netns add "$p-$name"
        ip -n "$p-$name" link set lo up
        ip -n "$p-net" link add "$p-$name" type veth peer name eth0 netns "$p-$name"
        ip -n "$p-net" link set "$p-$name" master "br$n" up
        ip -n "$p-$name" addr add "10.77.$n.$k/24" dev eth0
        ip -n "$p-$name" link set eth0 up
        ip -n "$p-$name" route add default via "10.77.$n.1"
        echo "$name" >> "$root/.stations"
    done
    ;;
run)
    p=$(cat "$root/.prefix") name=$1
    shift
    exec ip netns exec "$p-$name" unshare -m sh -c '
        mount --bind "$1/$2" "$1/station" || exit 1
        export XDG_DATA_HOME="$1/station/share" XDG_CONFIG_HOME="$1/station/config" TMPDIR="$1/station/tmp"
        shift 2
        exec "$@"' sh "$root" "$name" "$@"
    ;;
down)
    p=$(cat "$root/.prefix")
    for name in $(cat "$root/.stations" 2>/dev/null); do ip netns del "$p-$name" || true; done
    ip netns del "$p-net" || true
    rm -f "$root/.stations"
    ;;
*)
    echo "usage: stations.sh up ROOT NAME:SUBNET... | run ROOT NAME COMMAND... | down ROOT" >&2
    exit 2
    ;;
esac
