#!/usr/bin/env bash
# Start script: lays the reader out the way its Windows paths expect and starts it with mono,
# passing on its arguments (an invoice file, convert:FILE, view:FILE, /startBrowser).
# Work folder: $XMLREADER_WORK, or work/ in the checkout. It is the current folder and HOME, so the
# files the code names like C:\NORTETEC\..., the registry and the Desktop stay in it.
# The tests set XMLREADER_BUILD to their build output and XMLREADER_EXE to their driver.
set -e
top=$(cd "$(dirname "$0")/.." && pwd)
work=$(mkdir -p "${XMLREADER_WORK:-$top/work}" && cd "${XMLREADER_WORK:-$top/work}" && pwd)
out=${XMLREADER_BUILD:-$top/src/bin/Debug/net48}
tb=$top/stubs/TaxBrowser/bin/Debug/net48
[ -f "$out/xmlReader.exe" ] || dotnet build "$top/src/InvReader.vbproj" >&2
[ -f "$tb/TaxBrowser.exe" ] || dotnet build "$top/stubs/TaxBrowser/TaxBrowser.vbproj" >&2
# A file named relative to the caller's folder is passed on with its full path.
case ${1-} in convert:*|view:*) set -- "${1%%:*}:$(realpath "${1#*:}")";; ""|/*) ;; *) set -- "$(realpath "$1")";; esac
cd "$work"
# Form1 runs as the reader in a folder whose name ends in \Debug; it joins names to that folder
# with "\", which names files beside it.
app='bin\Debug'
mkdir -p "$app" && cp -r "$out"/. "$app"/
for f in zxing.dll ICSharpCode.SharpZipLib.dll taxb.ofd; do cp "$app/$f" "$app\\$f"; done
# The keys every Windows profile has (Mono keeps them as lower-case folders).
mkdir -p .mono/registry/CurrentUser/software/classes Desktop \
  .mono/registry/CurrentUser/software/microsoft/windows/currentversion/explorer/fileexts
# The eTax365 setting names the folder of the TaxBrowser stand-in. The code checks for and starts
# <folder>\Sys\TaxBrowser.exe, a name here that leads to <folder>/Sys/TaxBrowser.exe; started by
# that name, the stand-in writes its TaxBrowser.log here.
mkdir -p eTax365/Sys && cp "$tb"/TaxBrowser.exe eTax365/Sys/ && ln -sf eTax365/Sys/TaxBrowser.exe 'eTax365\Sys\TaxBrowser.exe'
# GetQFSettings finds \Qian.tbl, which DataTable.ReadXml reads as Qian.tbl.
printf '<?xml version="1.0" standalone="yes"?>\n<DocumentElement><Qian><Item>eTax365</Item><F1>%s/eTax365</F1></Qian></DocumentElement>\n' "$work" > Qian.tbl
ln -sf Qian.tbl '\Qian.tbl'
HOME=$work exec mono "$work/$app/${XMLREADER_EXE:-xmlReader.exe}" "$@"
