#!/usr/bin/env bash
# Starts the SQL Server stand-in (built by `dotnet build Agenda.slnx`) on 127.0.0.1:14330 with
# Agenda's schema, runs the given command, stops the stand-in and exits with the command's code.
root="$(cd "$(dirname "$0")/../.." && pwd)"
dotnet "$root/stubs/SqlServer/bin/Debug/net10.0/SqlServerStandIn.dll" 14330 "$root/004_AgendaDatos/sql/Agenda.sql" &
standin=$!
trap 'kill $standin 2>/dev/null' EXIT
for _ in $(seq 100); do
    (echo > /dev/tcp/127.0.0.1/14330) 2>/dev/null && break
    kill -0 $standin 2>/dev/null || exit 1
    sleep 0.2
done
"$@"
