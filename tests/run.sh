#!/usr/bin/env bash
# Builds the library and runs its tests under Mono, in a virtual X display.
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all DOTNET_NOLOGO=1 DOTNET_CLI_TELEMETRY_OPTOUT=1
xvfb-run -a dotnet test tests/swglobals.Tests.vbproj "$@"
