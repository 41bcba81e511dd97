#!/bin/sh
# Does, for a try of EvroRix here, what the cost tool's installer does on Windows: the per-user keys
# (HKCU\Software\PRICE Systems and \TorsaNo\TruePlanning_<major>_<minor>, 16_4 as the suite's version) and the
# two reference caches, made from ReferenceData.sql.
# InstallDir is the suite's folder, where About > License details finds LicenseClientTool.exe: 016's build output.
# Usage: setup.sh <app data folder>   (needs mono's csharp and sqlite3; build first)
set -e
appdata=$(realpath -m "$1")
here=$(dirname "$0")
installdir=$(realpath "$here/../../016_LicenseClientTool/src/bin/Debug/net48")
for db in CatalogCache Cache; do
  mkdir -p "$appdata/TruePlanning_16_4/$db"
  rm -f "$appdata/TruePlanning_16_4/$db/$db"
  sqlite3 "$appdata/TruePlanning_16_4/$db/$db" < "$here/ReferenceData.sql"
done
# The cost tool's data-set cache (DataSetCache/DataSet), with no data set yet: Save Data Set reads its tags.
mkdir -p "$appdata/TruePlanning_16_4/DataSetCache"
sqlite3 "$appdata/TruePlanning_16_4/DataSetCache/DataSet" "CREATE TABLE IF NOT EXISTS DataSet (DataSetId TEXT PRIMARY KEY, Name TEXT NOT NULL UNIQUE, Description TEXT, Tags TEXT, DatabaseType TEXT, ConnectionString TEXT NOT NULL, TimeStamp TEXT);"
csharp -e "foreach (var k in new[] { @\"Software\\PRICE Systems\\TruePlanning_16_4\", @\"Software\\TorsaNo\\TruePlanning_16_4\" }) { var key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(k); key.SetValue(\"AppDataPath\", \"$appdata\"); key.SetValue(\"DataSetsDirectory\", \"$appdata/DataSets\"); key.Close(); } var install = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@\"Software\\PRICE Systems\\TruePlanning_16_4\"); install.SetValue(\"InstallDir\", \"$installdir\"); install.Close();"
