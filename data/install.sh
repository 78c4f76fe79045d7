#!/usr/bin/env bash
# Lays the program's data files where it reads them, as an installer would: under the common
# application data folder (Mono: /usr/share), <product>/Settings/xml and <product>/Settings/Database.
# Files already there are kept. Usage: bash data/install.sh ["RTI Submission"]
set -e
here=$(cd "$(dirname "$0")" && pwd)
dest="/usr/share/${1:-RTI Submission}/Settings"
mkdir -p "$dest/xml" "$dest/Database"
for f in Settings.xml UserSettings.xml RegExps.xml TaxRates.xml; do
  [ -f "$dest/xml/$f" ] || cp "$here/$f" "$dest/xml/"
done
[ -d "$dest/PrintTemplates" ] || cp -r "$here/PrintTemplates" "$dest/"
[ -d "$dest/Excel Templates" ] || cp -r "$here/Excel Templates" "$dest/"
[ -f "$dest/Database/Blank Payrolls.mdb" ] || sqlite3 "$dest/Database/Blank Payrolls.mdb" < "$here/BlankPayrolls.sql"
