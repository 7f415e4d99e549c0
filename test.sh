#!/usr/bin/env bash
# Builds everything and runs all tests under Mono, with the stand-ins in stubs/ (see README.md):
# the SQL Server stand-in runs on 127.0.0.1:14333 while the tests run.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all PATH="$PWD/stubs:$PATH"
dotnet build stubs/sqlserver
mono stubs/sqlserver/bin/Debug/net48/SqlServerStandIn.exe 14333 &
server=$!
trap 'kill $server' EXIT
for _ in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/14333) 2>/dev/null && break; sleep 0.2; done
xvfb-run -a dotnet test tests/MyTools.Tests
