#!/usr/bin/env bash
# Builds the program and starts it with the SQL Server stand-in (stubs/SqlServer) on 127.0.0.1,14330.
# The stand-in keeps its databases in ~/.local/share/DirectLaunchSettings and stops with the program.
set -euo pipefail
cd "$(dirname "$0")"
export DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1
dotnet build src -nologo -v q
python3 stubs/SqlServer/sqlserver.py --port 14330 --user sa --password launch \
  --data "$HOME/.local/share/DirectLaunchSettings" &
trap "kill $!" EXIT
MONO_IOMAP=all mono src/bin/Debug/net48/DirectLaunchSettings.exe
