#!/usr/bin/env bash
# Lays out the example machine anew in the folder that umgebung.sh named: the registry of an
# installed machine, the installed frontend 7.85 with its shortcuts, the SQL Server stand-in
# instance VALNORIX with the backend 7.85; and the new frontend in the update folder beside the
# program in folder $1.
set -euo pipefail
hier=$(cd "$(dirname "$0")" && pwd)
: "${BEISPIEL:?source umgebung.sh first}"
rm -rf "$BEISPIEL"
mkdir -p "$Tmp" "$PUBLIC/Desktop" "$USERPROFILE/Desktop" "$ALLUSERSPROFILE/Start Menu" "$APPDATA/Start Menu"

schluessel() { # key folder, then name=value ...
  local ordner="$MONO_REGISTRY_PATH/LocalMachine/$1"; shift
  mkdir -p "$ordner"
  { echo "<values>"; for nw in "$@"; do echo "<value name=\"${nw%%=*}\" type=\"string\">${nw#*=}</value>"; done; echo "</values>"; } > "$ordner/values.xml"
}
programm=$BEISPIEL/Programme/VALNORIX
mkdir -p "$programm"
sqlite3 "$programm/VALNORIX.accde" < "$hier/frontend.sql"
echo "Alte Verknüpfung" > "$PUBLIC/Desktop/VALNORIX 7.85.lnk"
echo "Alte Verknüpfung" > "$ALLUSERSPROFILE/Start Menu/VALNORIX 7.85.lnk"
schluessel software/lordavex/kppatsql "InstallLocation=$programm" "DesktopLink=$PUBLIC/Desktop/VALNORIX 7.85.lnk" "StartmenuLink=$ALLUSERSPROFILE/Start Menu/VALNORIX 7.85.lnk"
schluessel software/microsoft/office/16.0/access/installroot 'Path=C:\Program Files\Microsoft Office\root\Office16\'
schluessel "software/microsoft/microsoft sql server native client 11.0/currentversion" "Version=11.0.7001.0"

instanz=$SQLSERVER_STANDIN/VALNORIX
mkdir -p "$instanz"
echo "13.0.5026.0" > "$instanz/version.txt"
printf 'kppuser\tKpp2019\n' > "$instanz/logins.txt"
sqlite3 "$instanz/KPP.db" "VACUUM"
mono "$hier/../bin/sqlcmd.exe" -i "$hier/backend.sql" -S 'localhost\VALNORIX' -U kppuser -P Kpp2019 -d KPP

mkdir -p "$1/VALNORIX791"
rm -f "$1/VALNORIX791/VALNORIX.accde"
sqlite3 "$1/VALNORIX791/VALNORIX.accde" < "$hier/frontend791.sql"
cp "$hier/../../src/Resources/Leer.ico" "$1/VALNORIX791/VALNORIX.ico"
