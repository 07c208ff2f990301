#!/usr/bin/env bash
# Builds everything, starts the SQL Server and Distiller stand-ins, runs EDKB09.exe once in its run
# folder /tmp/edkb09, where the folders of the shipped parameters.cfg lie, then stops both stand-ins.
set -eu
cd "$(dirname "$0")"
dotnet build EDKB09.sln -v q -nologo
run=/tmp/edkb09
mkdir -p $run/daten $run/ps $run/pdf $run/edkb08 $run/sql
# The run lock: a missing file ends the run at once, "1" means a run is active.
[ -f $run/daten/RunStatus.txt ] || echo 0 > $run/daten/RunStatus.txt
mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe 14330 $run/sql db > $run/sqlserver.log 2>&1 &
sql=$!
mono stubs/Distiller/bin/Debug/net48/Distiller.exe $run/ps $run/pdf > $run/distiller.log 2>&1 &
distiller=$!
trap 'kill $sql $distiller 2>/dev/null || true' EXIT
for i in $(seq 100); do grep -q listening $run/sqlserver.log && break; sleep 0.2; done
exe=$PWD/src/bin/Debug/net48/EDKB09.exe
(cd $run && MONO_IOMAP=all env -u DISPLAY mono "$exe")
