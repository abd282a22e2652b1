#!/usr/bin/env bash
# Builds and starts KSP's example form (needs the database of .ci/db-setup and an X display).
set -euo pipefail
cd "$(dirname "$0")"
dotnet build KSPExample.vbproj -nologo -v q
cd bin/Debug/net48
MONO_IOMAP=all LANG=ja_JP.UTF-8 exec mono KSPExample.exe
