#!/usr/bin/env bash
# The test command: builds the library and runs its tests under Mono, in a virtual X display,
# against the stand-ins that stubs/start.sh starts (and stops again). Needs root.
set -euo pipefail
cd "$(dirname "$0")/.."
source stubs/start.sh
start_database
start_network
xvfb-run -a dotnet test tests/swglobals.Tests.vbproj "$@"
