#!/usr/bin/env bash
# Builds the program and starts it, with the SQL Server stand-in (stubs/SqlServer) on 127.0.0.1,14330
# started first unless it already runs. Like a database server, the stand-in stays up after the
# program closes (so a restart after an update finds it); it keeps its databases and its log in
# ~/.local/share/DirectLaunchSettings.
set -euo pipefail
cd "$(dirname "$0")"
export DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1
dotnet build src -nologo -v q
data="$HOME/.local/share/DirectLaunchSettings"
if ! (exec 3<>/dev/tcp/127.0.0.1/14330) 2>/dev/null; then
  mkdir -p "$data"
  nohup python3 stubs/SqlServer/sqlserver.py --port 14330 --user sa --password launch --data "$data" \
    >"$data/sqlserver.log" 2>&1 &
  for _ in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/14330) 2>/dev/null && break; sleep 0.1; done
fi
MONO_IOMAP=all mono src/bin/Debug/net48/DirectLaunchSettings.exe
