#!/usr/bin/env bash
# Starts the program on the stand-ins: bash run.sh [frmLogin|Form1]
# Builds everything, starts the SQL Server and web-hook stand-ins (data in ./data), then the program.
set -e
cd "$(dirname "$0")"
dotnet build BrinoRix.slnx -v q -nologo >/dev/null
mkdir -p data
mono stubs/SqlServer/bin/Debug/net48/SqlServerStub.exe 14330 data/tortevan.db & sql=$!
mono stubs/WebHooks/bin/Debug/net48/WebHooksStub.exe 18080 data/webhooks.log & hooks=$!
trap 'kill $sql $hooks 2>/dev/null' EXIT
sleep 2
cd data
MONO_IOMAP=all mono ../src/bin/Debug/net48/BrinoRix.exe "$@"
