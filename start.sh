#!/bin/bash
# Starts the program as a user does, with the SQL Server stand-in (stubs/SqlServer):
#   ./start.sh [start folder]        (default /tmp/example; a lowercase path)
# Builds both, makes the example databases in the folder when it holds no al*.mdf (src/structure.sql
# with tests/data/customer.sql, and datachang.mdf with tests/data/datachang.sql), starts the
# stand-in (instance SQLAPPSRV on 127.0.0.1:14330, its master in <folder>/master, first sa password
# SA_PASSWORD_PLACEHOLDER_1), then the program in that folder; the stand-in stops with the program.
set -e
root="$(cd "$(dirname "$0")" && pwd)"
folder="${1:-/tmp/example}"
dotnet build "$root/src" -v q >/dev/null
dotnet build "$root/stubs/SqlServer" -v q >/dev/null
server="$root/stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll"
mkdir -p "$folder/c:/logs"
if ! ls "$folder"/al*.mdf >/dev/null 2>&1; then
    dotnet "$server" --database "$folder/al2026.mdf" --script "$root/src/structure.sql" --script "$root/tests/data/customer.sql"
    dotnet "$server" --database "$folder/datachang.mdf" --script "$root/src/structure.sql" --script "$root/tests/data/datachang.sql"
fi
dotnet "$server" --port 14330 --master "$folder/master" --sa-password SA_PASSWORD_PLACEHOLDER_1 &
trap 'kill $!' EXIT
sleep 2
cd "$folder"
run="mono $root/src/bin/Debug/net48/WindowsApplication1.exe"
if [ -z "$DISPLAY" ]; then run="xvfb-run -a $run"; fi
MONO_IOMAP=all LANG=en_GB.UTF-8 $run
