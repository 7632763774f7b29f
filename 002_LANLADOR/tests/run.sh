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
# Mono's Windows Forms on X11 copes badly with a program that, like this one, shows message boxes
# from its folder watcher's threads: now and then its thread stops answering, or a finalizer fails
# after the last test. So the results file, not the exit code, tells the outcome, a run has five
# minutes, and a failed run is run once more.
fiscal() {
    rm -f results.xml
    pkill -f FiscalProcessor.exe || true
    MONO_IOMAP=all timeout 300 xvfb-run -a sh -c 'openbox & mono xunit.console.exe LANLADOR.Tests.dll -noappdomain -noshadow -xml results.xml' || true
    grep -Eq '<assembly .* total="[1-9][0-9]*" passed="[0-9]+" failed="0" skipped="0" time="[0-9.]+" errors="0"' results.xml
}
fiscal || fiscal
