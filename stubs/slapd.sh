#!/bin/sh
# Stand-in for the Active Directory domain controller: starts Debian's slapd on 127.0.0.1 with
# fresh databases holding seed.ldif and configuration.ldif ("slapd.sh stop" only stops it). Point
# the program at it with LDAP_SERVER=127.0.0.1:${LDAP_PORT:-10389}.
cd "$(dirname "$0")"
DB=/tmp/security-ldap
if [ -f $DB/slapd.pid ]; then
  kill "$(cat $DB/slapd.pid)" 2>/dev/null
  while [ -f $DB/slapd.pid ] && kill -0 "$(cat $DB/slapd.pid)" 2>/dev/null; do sleep 0.1; done
fi
[ "$1" = stop ] && exit 0
rm -rf $DB && mkdir -p $DB/config
/usr/sbin/slapadd -q -f slapd.conf -b DC=galdadex,DC=local -l seed.ldif && /usr/sbin/slapadd -q -f slapd.conf -b CN=Configuration,DC=galdadex,DC=local -l configuration.ldif && /usr/sbin/slapd -f slapd.conf -h "ldap://127.0.0.1:${LDAP_PORT:-10389}/"
