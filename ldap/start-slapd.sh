#!/bin/bash
# Starts Debian's slapd (apt-get install slapd ldap-utils) as the domain controllers of the sample
# network: schema ad.schema, data corp.ldif and lab.ldif, on
# 127.0.0.1:<port> (default 3890), all its files in /tmp/security-slapd-<port>. Installs nothing.
# The program reaches it through SECURITY_LDAP_SERVER=127.0.0.1:<port> (stubs/Directory).
# Stop it with ldap/stop-slapd.sh [port].
set -e
HERE="$(cd "$(dirname "$0")" && pwd)"
PORT="${1:-3890}"
DIR="/tmp/security-slapd-$PORT"
"$HERE/stop-slapd.sh" "$PORT"
rm -rf "$DIR" && mkdir -p "$DIR/corp" "$DIR/lab"
cat > "$DIR/slapd.conf" <<CONF
include /etc/ldap/schema/core.schema
include /etc/ldap/schema/cosine.schema
include /etc/ldap/schema/inetorgperson.schema
include $HERE/ad.schema
pidfile $DIR/slapd.pid
argsfile $DIR/slapd.args
modulepath /usr/lib/ldap
moduleload back_mdb
rootDSE $HERE/rootdse.ldif
access to attrs=userPassword by anonymous auth by self read by * none
access to * by * read
database mdb
suffix "DC=corp,DC=example,DC=local"
directory $DIR/corp
database mdb
suffix "DC=lab,DC=example,DC=local"
directory $DIR/lab
CONF
# Computer accounts have logged on at the start time (lastLogon is a FILETIME: 100 ns since 1601).
NOW=$(( ($(date +%s) + 11644473600) * 10000000 ))
for d in corp lab; do
  sed "s/@NOW@/$NOW/" "$HERE/$d.ldif" | slapadd -q -f "$DIR/slapd.conf" -b "DC=$d,DC=example,DC=local"
done
slapd -f "$DIR/slapd.conf" -h "ldap://127.0.0.1:$PORT/"
for i in $(seq 50); do
  ldapsearch -x -H "ldap://127.0.0.1:$PORT" -b "" -s base >/dev/null 2>&1 && break
  sleep 0.1
done
echo "slapd on 127.0.0.1:$PORT; use: export SECURITY_LDAP_SERVER=127.0.0.1:$PORT"
