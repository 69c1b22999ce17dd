#!/bin/bash
# Stand-in for the Windows machine the FixPack1 wizard (DALNORA.EXE) runs on. It builds the wizard
# and lays out, under the folder given (default /tmp/fixpack1):
#   registry/    a Mono registry for MONO_REGISTRY_PATH: the IIS key, the DB2 key and
#                HKLM\SOFTWARE\IBM\ISec Server with Path, UserName, Port and Password (a length)
#   ISec Server/ the installed base product, with an IBMISSVR.CFG (CRLF lines, Version=1.1.0.0)
#   FixPack1/    the fix pack package: DALNORA.exe, the isec folder (payload and an IBMISSVR.CFG
#                with the installer's trace and event-log keys), README_FP1.TXT, IBMISSAG.PDF and
#                LICENSE.TXT placeholders
#   eventlog/    the folder for MONO_EVENTLOG_TYPE=local:<folder>
# iisreset (beside this script) records the IIS state in iis.state there when IISRESET_STATE
# points at it. Running this again starts the sandbox afresh.
set -eu
STUBS=$(cd "$(dirname "$0")" && pwd)
SB=${1:-/tmp/fixpack1}
mkdir -p "$SB"
SB=$(cd "$SB" && pwd)
rm -rf "$SB/registry" "$SB/ISec Server" "$SB/FixPack1" "$SB/eventlog" "$SB/iis.state"

dotnet build "$STUBS/../001_FixPack1/src/FixPack1.vbproj" -nologo -v q -o "$SB/FixPack1" >/dev/null

crlf() { sed 's/$/\r/' > "$1"; }

reg="$SB/registry/LocalMachine"
mkdir -p "$reg/system/currentcontrolset/services/w3svc/performance" \
         "$reg/software/ibm/db2/currentversion" "$reg/software/ibm/isec server"
cat > "$reg/software/ibm/isec server/values.xml" <<XML
<values>
<value name="Path" type="string">$SB/ISec Server</value>
<value name="UserName" type="string">db2admin</value>
<value name="Port" type="int">50000</value>
<value name="Password" type="int">8</value>
</values>
XML

mkdir -p "$SB/ISec Server" "$SB/eventlog"
crlf "$SB/ISec Server/IBMISSVR.CFG" <<CFG
[ISecServer]
Version=1.1.0.0
DatabaseName=ISECDB
DatabasePort=50000
CFG

isec="$SB/FixPack1/isec"
mkdir -p "$isec/bin"
echo "stand-in for the fix pack's server library" > "$isec/bin/ISecServer.dll"
echo "stand-in for the fix pack's help page" > "$isec/ISecHelp.htm"
crlf "$isec/IBMISSVR.CFG" <<CFG
ISecInstallerLogFilePathName=DALNORA.LOG
ISecInstallerTraceEnabled=True
ISecServerTraceLevel=2
ISecInstallerEventLogEnabled=True
ISecServerEventLogLevel=3
CFG
echo "stand-in for the fix pack readme" > "$SB/FixPack1/README_FP1.TXT"
echo "stand-in for the administrator's guide" > "$SB/FixPack1/IBMISSAG.PDF"
echo "stand-in for the license" > "$SB/FixPack1/LICENSE.TXT"
echo "$SB"
