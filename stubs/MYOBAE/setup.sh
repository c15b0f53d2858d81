#!/usr/bin/env bash
# Stands for what the MYOB AE installer (and an AE administrator) leave on a machine, for a run of
# pbWrapper's import and validation jobs: the Document Manager folder under ProgramFiles with its two
# assemblies (stand-ins built from stubs/MYOBAE), the deploy folder with lookup.xml naming the VPMSER
# database at the SQL Server stand-in, the registry values that point at them, the PBFiles folder, the
# file store folder and the demo practice's rows (demo.sql) with one demo .pb file to import.
# Run as root after the build and stubs/SqlServer/start.sh (which leaves VPMSER empty): stubs/MYOBAE/setup.sh
# Then run the jobs with the same ProgramFiles in the environment (the code reads that variable).
set -euo pipefail
cd "$(dirname "$0")"
PF="${ProgramFiles:-/opt/ProgramFiles}"
HOME_AE="${MYOBAE_HOME:-/var/lib/myobae}"
PORT="${SQL_PORT:-14330}"
PRODUCT="${PRODUCT:-Premium}"
DM="$PF/MYOB/Knowledge Management/Document Manager"

for a in MYOB.KM.Core MYOB.KM.FileStore; do
  [ -f "$a/bin/Debug/$a.dll" ] || dotnet build -v q "$a" >/dev/null
  mkdir -p "$DM" && cp "$a/bin/Debug/$a.dll" "$DM/"
done
mkdir -p "$HOME_AE/deploy" "$HOME_AE/filestore" "$HOME_AE/pbfiles" /usr/share/ELLERA/ATOJalvoNix
cat > "$HOME_AE/deploy/lookup.xml" <<EOF
<?xml version="1.0" encoding="utf-8"?>
<Params>
  <ConnectionString String_Value="data source=127.0.0.1,$PORT;database=VPMSER;user id=vpmser;password=vpmser">VPMSER</ConnectionString>
</Params>
EOF

csharp -e "
Microsoft.Win32.Registry.SetValue(@\"HKEY_LOCAL_MACHINE\\SOFTWARE\\MYOB\\Central\", \"DeployFolder\", @\"$HOME_AE/deploy\");
Microsoft.Win32.Registry.SetValue(@\"HKEY_CURRENT_USER\\SOFTWARE\\ELLERA\\JalvoNix\\$PRODUCT\\nik\", \"PBFilesFolder\", @\"$HOME_AE/pbfiles\");"

sed "s#@FILESTORE@#$HOME_AE/filestore#" demo.sql | mariadb VPMSER

printf 'Demo letter for the import.\n' > "$HOME_AE/pbfiles/Letter.txt"
printf '%-15s: %s\n' Docname Letter filename "$HOME_AE/pbfiles/Letter.txt" Custom1 DEMO01 \
  Custom2 Tax Custom3 'Year\2026' > "$HOME_AE/pbfiles/Letter.txt.pb"
echo "MYOB AE stand-in ready: ProgramFiles=$PF, deploy folder $HOME_AE/deploy, file store $HOME_AE/filestore, PBFiles $HOME_AE/pbfiles (product $PRODUCT)"
