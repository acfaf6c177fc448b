#!/usr/bin/env bash
# Starts one program as a user would: bash start.sh Query|Reports|Import|MassChangeIDs
# Builds what is missing, creates the database from db/pdexpress.sql on first use, starts the SQL Server
# stand-in on the port named in pdexpress.config, and runs the program under Mono (its own Xvfb when no
# DISPLAY is set). Everything the run writes stays in ./run.
set -eo pipefail
cd "$(dirname "$0")"
case "$1" in
  Query) dir=001_Query ;; Reports) dir=002_Reports ;; MassChangeIDs) dir=003_MassChangeIDs ;; Import) dir=004_Import ;;
  *) echo "usage: bash start.sh Query|Reports|Import|MassChangeIDs" >&2; exit 2 ;;
esac
export LANG=en_US.UTF-8 MONO_IOMAP=all
unset LC_ALL
run=$PWD/run
export MONO_REGISTRY_PATH=$run/registry
mkdir -p "$run/data" "$MONO_REGISTRY_PATH/LocalMachine/software/odbc/odbc.ini"
bin=$PWD/$dir/src/bin/Debug/net48
server=$PWD/stubs/SqlServer/bin/Debug/net48/SqlServer.exe
[ -f "$bin/$1.exe" ] && [ -f "$server" ] || dotnet build PDExpress.slnx -nologo -v q -clp:ErrorsOnly
[ -f "$run/data/PDExpress.db" ] || mono "$server" --data "$run/data" --database PDExpress --script db/pdexpress.sql
port=$(sed -n 's/.*key="SQLServerName" value="[^,"]*,\([0-9]*\)".*/\1/p' "$bin/pdexpress.config")
if ! (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; then
  mono "$server" --data "$run/data" --port "$port" --user pdexpress --password pdexpress > "$run/server.log" 2>&1 &
  until grep -q listening "$run/server.log"; do sleep 0.2; done
fi
cd "$bin"
if [ -n "$DISPLAY" ]; then exec mono "$1.exe"; else exec xvfb-run -a mono "$1.exe"; fi
