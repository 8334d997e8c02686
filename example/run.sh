#!/usr/bin/env bash
# Runs the example host against the stand-in database "custcommon" (made once from stubs/db, then kept):
#   bash example/run.sh call CustCommon.CommonDAL.GetMaxID Group
set -euo pipefail
top=$(cd "$(dirname "$0")/.." && pwd)
export MONO_IOMAP=all
bash "$top/stubs/db/start.sh"
psql -h 127.0.0.1 -U postgres -d custcommon -Atc "SELECT 1" >/dev/null 2>&1 || bash "$top/stubs/db/start.sh" custcommon
dotnet build "$top/example/Example.vbproj" -nologo -v q >/dev/null
exec mono "$top/example/bin/Debug/net48/Example.exe" "$@"
