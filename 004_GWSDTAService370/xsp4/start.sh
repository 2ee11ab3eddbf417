#!/bin/sh
# Builds 004 and serves its site (004_GWSDTAService370/src) with Debian's xsp4 on 127.0.0.1:
#   sh 004_GWSDTAService370/xsp4/start.sh [port]   (default 8370)
# xsp4 4.2 refers to Mono's old TLS types (Mono.Security.Protocol.Tls), which Mono 6 no longer
# ships, so it stops before it listens. This runs a copy of it in the site's bin in which two names
# are changed: its Mono.Security reference becomes Xsp6.Security (built from the stand-in
# stubs/Xsp6Security/Xsp6.Security.cs) and its own name xsp6, so that the web application's
# domain loads this copy, not the GAC's.
set -e
here=$(cd "$(dirname "$0")" && pwd)
site=$(dirname "$here")/src
stub=$(dirname "$(dirname "$here")")/stubs/Xsp6Security
dotnet build "$site/GWSDTAService370.csproj" -nologo -v q
cd "$site/bin"
sn -q -e /usr/lib/mono/4.5/xsp4.exe mono.pub
mcs -nologo -target:library -delaysign+ -keyfile:mono.pub -r:Mono.Security.dll -out:Xsp6.Security.dll "$stub/Xsp6.Security.cs"
LC_ALL=C sed 's/\x00Mono\.Security\x00/\x00Xsp6.Security\x00/; s/\x00xsp4\x00/\x00xsp6\x00/' /usr/lib/mono/4.5/xsp4.exe > xsp6.exe
cd "$site"
exec mono bin/xsp6.exe --address 127.0.0.1 --port "${1:-8370}" --nonstop
