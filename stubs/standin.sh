#!/usr/bin/env bash
# SQL Server stand-in (stub): starts (or stops, with "stop") PostgreSQL, the Kerberos KDC that
# stands in for Windows sign-in, and the TDS server in stubs/SqlServerStandIn. Settings: standin.env.
set -eu
stubs=$(cd "$(dirname "$0")" && pwd)
set -a
. "$stubs/standin.env"
STANDIN_PG="Host=127.0.0.1;Port=$STANDIN_PG_PORT;Database=sqlserver"
set +a
state=$STANDIN_STATE
pgbin=/usr/lib/postgresql/15/bin

stop() {
    [ -f "$state/standin.pid" ] && kill "$(cat "$state/standin.pid")" 2>/dev/null || true
    [ -f "$state/krb5kdc.pid" ] && kill "$(cat "$state/krb5kdc.pid")" 2>/dev/null || true
    [ -d "$state/pg" ] && su postgres -c "$pgbin/pg_ctl -D $state/pg -m fast stop" >/dev/null 2>&1 || true
    rm -f "$state/standin.pid" "$state/krb5kdc.pid"
}
if [ "${1:-start}" = stop ]; then stop; exit 0; fi
stop

need=""
for p in postgresql-15 krb5-kdc krb5-admin-server krb5-user; do
    dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"
done
if [ -n "$need" ]; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $need >/dev/null
fi
dotnet build "$stubs/SqlServerStandIn/SqlServerStandIn.vbproj" -nologo -v q >/dev/null

# PostgreSQL: its own data folder, password logins on loopback, the login sa.
mkdir -p "$state"
if [ ! -f "$state/pg/PG_VERSION" ]; then
    rm -rf "$state/pg"
    mkdir -p "$state/pg" && chown postgres "$state" "$state/pg"
    su postgres -c "$pgbin/initdb -D $state/pg -U postgres --auth-local=trust --auth-host=scram-sha-256" >/dev/null
fi
chown postgres "$state"
su postgres -c "$pgbin/pg_ctl -D $state/pg -w -l $state/pg.log -o '-p $STANDIN_PG_PORT -k $state -c listen_addresses=127.0.0.1' start" >/dev/null
psql() { PGOPTIONS="-c client_min_messages=warning" command psql -X -q -v ON_ERROR_STOP=1 -h "$state" -p "$STANDIN_PG_PORT" -U postgres "$@"; }
psql -d postgres -c "SELECT 1" >/dev/null
if [ -z "$(psql -d postgres -tAc "SELECT 1 FROM pg_roles WHERE rolname = 'sa'")" ]; then
    psql -d postgres -c "CREATE ROLE sa LOGIN SUPERUSER"
fi
psql -d postgres -c "ALTER ROLE sa PASSWORD '$STANDIN_SA_PASSWORD'"
[ -n "$(psql -d postgres -tAc "SELECT 1 FROM pg_database WHERE datname = 'sqlserver'")" ] ||
    psql -d postgres -c "CREATE DATABASE sqlserver OWNER sa"
psql -d sqlserver -f "$stubs/catalog.sql" >/dev/null

# Kerberos: the realm, the Windows user with a ticket, and the service principal of the server.
mkdir -p "$state/krb5"
if [ ! -f "$state/krb5/principal" ]; then
    kdb5_util create -s -r BACKEND.TEST -P "$(head -c 18 /dev/urandom | base64)" >/dev/null
    kadmin.local -q "addprinc -randkey MSSQLSvc/localhost" >/dev/null 2>&1
    kadmin.local -q "addprinc -randkey MSSQLSvc/localhost:$STANDIN_PORT" >/dev/null 2>&1
fi
krb5kdc -P "$state/krb5kdc.pid"
userpw=$(head -c 18 /dev/urandom | base64)
kadmin.local -q "addprinc -pw $userpw $STANDIN_WINDOWS_USER" >/dev/null 2>&1
kadmin.local -q "cpw -pw $userpw $STANDIN_WINDOWS_USER" >/dev/null 2>&1
echo "$userpw" | kinit "$STANDIN_WINDOWS_USER" >/dev/null

# The TDS server.
nohup dotnet "$stubs/SqlServerStandIn/bin/Debug/net10.0/SqlServerStandIn.dll" > "$state/standin.log" 2>&1 &
echo $! > "$state/standin.pid"
for i in $(seq 1 100); do
    (exec 3<>"/dev/tcp/127.0.0.1/$STANDIN_PORT") 2>/dev/null && exit 0
    sleep 0.2
done
echo "the stand-in did not start; see $state/standin.log" >&2
exit 1
