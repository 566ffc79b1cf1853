#!/bin/bash
# Stand-in for Active Directory domain controllers, used for trying and testing the program.
# Brings up two OpenLDAP slapd instances serving the sample domain "localhost" (DC=localhost)
# from domain.ldif with the schema ad.schema: DC1 on ldap://127.0.0.1:389/, DC2 on
# ldap://127.0.0.2:389/. Both hold the same data except some lastLogon values, so the program's
# latest-logon-across-DCs merge shows. Anonymous binds may read and write; a simple bind as
# CN=Administrator,CN=Users,DC=localhost with password "secret" works too.
#
#   bash stubs/ad-dc/start.sh        start (stops the two it started before, first)
#   bash stubs/ad-dc/start.sh stop   stop only the two it started (pids in $ADDC_RUN/pids)
#
# Needs root (port 389) and the Debian packages slapd and ldap-utils. Everything lives in
# $ADDC_RUN (default /tmp/ad-dc); the system slapd service is never used, and is stopped if it is
# running, because it listens on port 389 of every address. ADDC_PORT picks another port.
# Where an AppArmor profile for slapd exists (Ubuntu), slapd is run from a copy in $ADDC_RUN,
# which that profile (bound to /usr/sbin/slapd) does not confine.
set -eu
HERE=$(cd "$(dirname "$0")" && pwd)
RUN=${ADDC_RUN:-/tmp/ad-dc}
PORT=${ADDC_PORT:-389}

stop() {
    [ -s "$RUN/pids" ] || return 0
    for p in $(cat "$RUN/pids"); do
        # Only a process still running one of our configs is stopped (the pid may be reused).
        if grep -qs "$RUN/dc" "/proc/$p/cmdline"; then
            kill "$p"
            for i in $(seq 50); do kill -0 "$p" 2>/dev/null || break; sleep 0.1; done
            echo "stopped $p"
        fi
    done
    rm -f "$RUN/pids"
}

# Writes domain.ldif for DC number $1, with every @...@ replaced (see the top of domain.ldif).
ldif() {
    while IFS= read -r line; do
        case $line in
        *': @'*@)
            attr=${line%%:*} spec=${line#*: @}
            spec=${spec%@}
            case $spec in *'|'*) if [ "$1" = 1 ]; then spec=${spec%%|*}; else spec=${spec#*|}; fi ;; esac
            [ -n "$spec" ] || continue
            s=$(date -u -d "$spec" +%s)
            if [ "$attr" = whenCreated ]; then
                echo "$attr: $(date -u -d "@$s" +%Y%m%d%H%M%S).0Z"
            else # Windows FILETIME: 100 ns ticks since 1601-01-01 UTC
                echo "$attr: $(( (s + 11644473600) * 10000000 ))"
            fi ;;
        *) printf '%s\n' "$line" ;;
        esac
    done < "$HERE/domain.ldif"
}

case ${1:-start} in
stop) stop; exit 0 ;;
start) ;;
*) echo "usage: $0 [start|stop]" >&2; exit 2 ;;
esac

stop
if [ -s /run/slapd/slapd.pid ] && kill -0 "$(cat /run/slapd/slapd.pid)" 2>/dev/null; then
    echo "stopping the system slapd service, which holds port 389"
    service slapd stop >/dev/null 2>&1 || kill "$(cat /run/slapd/slapd.pid)"
    sleep 1
fi

mkdir -p "$RUN"
SLAPD=/usr/sbin/slapd
if [ -e /etc/apparmor.d/usr.sbin.slapd ]; then
    cp /usr/sbin/slapd "$RUN/slapd"
    SLAPD=$RUN/slapd
fi

pids=
for n in 1 2; do
    d=$RUN/dc$n
    rm -rf "$d"
    mkdir -p "$d/db"
    cat > "$d/slapd.conf" <<CONF
# Stand-in DC$n for trying and testing AD Tidy, written by $HERE/start.sh
include /etc/ldap/schema/core.schema
include "$HERE/ad.schema"
pidfile "$d/slapd.pid"
argsfile "$d/slapd.args"
modulepath /usr/lib/ldap
moduleload back_mdb
sizelimit unlimited
allow bind_anon_dn update_anon
database mdb
suffix "DC=localhost"
rootdn "CN=Administrator,CN=Users,DC=localhost"
rootpw secret
directory "$d/db"
access to * by * write
CONF
    ldif $n > "$d/domain.ldif"
    "$SLAPD" -T add -q -f "$d/slapd.conf" -l "$d/domain.ldif"
    url=ldap://127.0.0.$n:$PORT/
    if ! "$SLAPD" -f "$d/slapd.conf" -h "$url"; then
        echo "slapd for DC$n ($url) did not start; port in use or not root? To see why, run:" >&2
        echo "  $SLAPD -d 256 -f $d/slapd.conf -h $url" >&2
        echo "$pids" > "$RUN/pids"; exit 1
    fi
    for i in $(seq 50); do [ -s "$d/slapd.pid" ] && break; sleep 0.1; done
    p=$(cat "$d/slapd.pid")
    pids="$pids${pids:+ }$p"
    echo "DC$n $url pid $p"
done
echo "$pids" > "$RUN/pids"
echo "pids: $pids (also in $RUN/pids; stop with: bash $HERE/start.sh stop)"
