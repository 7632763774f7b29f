#!/usr/bin/env bash
# Builds both programs, the stand-ins and the tests, then runs all the tests: the compiler's with
# dotnet test, the fiscal program's under mono in Xvfb (with a window manager, for the tray).
# They need what .ci/run sets up: MariaDB with stubs/licence.sql, the CUPS queue PDF and the
# seller's certificate.
set -euo pipefail
cd "$(dirname "$0")"
dotnet test compiler/LanladorCompiler.Tests.csproj
dotnet build fiscal/LANLADOR.Tests.vbproj
cd fiscal/bin/Debug/net48
MONO_IOMAP=all xvfb-run -a sh -c 'openbox & mono xunit.console.exe LANLADOR.Tests.dll -noappdomain -noshadow'
