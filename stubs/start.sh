#!/usr/bin/env bash
# Stand-in for the manager program that starts TeamTimeSheetOLAP: makes the database from
# TeamTimeSheet.sql when it is missing, writes the registry values frmMain_Load reads where they are
# not set yet, and starts the built program under Mono, passing its own arguments on.
# TTO_DATA (default ~/.local/share/TeamTimeSheet) is the database folder.
set -e
here=$(cd "$(dirname "$0")" && pwd)
data=${TTO_DATA:-$HOME/.local/share/TeamTimeSheet}
mkdir -p "$data"
[ -f "$data/TeamTimeSheet.mdb" ] || sqlite3 "$data/TeamTimeSheet.mdb" < "$here/TeamTimeSheet.sql"
key="$HOME/.mono/registry/CurrentUser/software/peldenor/tto"
mkdir -p "$key"
if [ ! -f "$key/values.xml" ]; then
  cat > "$key/values.xml" <<XML
<values>
<value name="AllowTaskItems" type="string">1</value>
<value name="AllowAppointmentItems" type="string">1</value>
<value name="CurrentUser" type="string">Alice Admin</value>
<value name="DBChoice" type="string">0</value>
<value name="DBConnectionString" type="string">$data</value>
</values>
XML
fi
exe="$here/../src/bin/Debug/net48/TeamTimeSheetOLAP.exe"
MONO_IOMAP=all exec mono "$exe" "$@"
