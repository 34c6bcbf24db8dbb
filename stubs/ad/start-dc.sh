#!/usr/bin/env bash
# Stand-in for the customer's Active Directory: provisions (once) and starts a Samba Active
# Directory domain controller from Debian's samba package, in a folder of its own, listening on
# 127.0.0.1 only: NetBIOS domain EXAMPLE, realm example.test, LDAP with simple binds allowed.
# Safe to run twice. Sample data: OUs Sales and IT, users alice, bob and carol in them and eight
# more in CN=Users, the group "Sales Team" and the computers WS01 and WS02. Every sample user's
# password is Passw0rd!
set -euo pipefail
DIR="${NETDOCAD_DC_DIR:-/var/lib/netdocad-dc}"
CONF="$DIR/etc/smb.conf"
PASSWORD='Passw0rd!'

ldap_answers() {
    ldbsearch -H ldap://127.0.0.1 -s base -b "" defaultNamingContext >/dev/null 2>&1
}

if [ ! -f "$DIR/private/sam.ldb" ]; then
    rm -rf "$DIR"
    mkdir -p "$DIR"
    samba-tool domain provision --targetdir="$DIR" --realm=EXAMPLE.TEST --domain=EXAMPLE \
        --server-role=dc --dns-backend=NONE --adminpass="$PASSWORD" --host-name=localdc \
        --option="interfaces = lo" --option="bind interfaces only = yes" \
        --option="server services = ldap, cldap" >"$DIR/provision.log" 2>&1
    # Provisioning leaves these out of smb.conf: simple binds without TLS, and logs kept here.
    sed -i "/^\[global\]/a ldap server require strong auth = no\nlog file = $DIR/log.%m" "$CONF"
    SAM="$DIR/private/sam.ldb"
    samba-tool ou add "OU=Sales" -H "$SAM" >/dev/null
    samba-tool ou add "OU=IT" -H "$SAM" >/dev/null
    samba-tool user add alice "$PASSWORD" --userou="OU=IT" --given-name=Alice --surname=Admin -H "$SAM" >/dev/null
    samba-tool user add bob "$PASSWORD" --userou="OU=Sales" --given-name=Bob --surname=Seller -H "$SAM" >/dev/null
    samba-tool user add carol "$PASSWORD" --userou="OU=Sales" --given-name=Carol --surname=Clerk -H "$SAM" >/dev/null
    samba-tool group add "Sales Team" --groupou="OU=Sales" -H "$SAM" >/dev/null
    samba-tool group addmembers "Sales Team" bob,carol -H "$SAM" >/dev/null
    # More users in CN=Users: expanding it draws more than 25 nodes, which asks first.
    for user in dave erin frank grace heidi ivan judy mallory; do
        samba-tool user add "$user" "$PASSWORD" -H "$SAM" >/dev/null
    done
    samba-tool computer add WS01 --computerou="OU=IT" -H "$SAM" >/dev/null
    samba-tool computer add WS02 -H "$SAM" >/dev/null
    # Reads without a login see the domain, as a Windows user's own login does (DirectoryEntry.Exists).
    samba-tool forest directory_service dsheuristics 0000002 -H "$SAM" >/dev/null
    samba-tool dsacl set --objectdn="DC=example,DC=test" --sddl="(A;CI;RPLCLORC;;;AN)" -H "$SAM" >/dev/null
fi

if ! ldap_answers; then
    samba -s "$CONF" -D
    for _ in $(seq 1 60); do
        ldap_answers && break
        sleep 1
    done
fi
ldap_answers || { echo "the domain controller did not answer on ldap://127.0.0.1" >&2; exit 1; }
echo "domain controller EXAMPLE (example.test) answers on ldap://127.0.0.1"
