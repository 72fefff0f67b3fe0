#!/bin/bash
# Builds everything and runs all tests, with the registry (HOME, MONO_REGISTRY_PATH) in a
# temporary folder and a virtual X display for the dialogs.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build Program.slnx
tmp=$(mktemp -d)
mkdir -p "$tmp/home" "$tmp/machine"
export MONO_IOMAP=all DOTNET_CLI_HOME="${DOTNET_CLI_HOME:-$HOME}" HOME="$tmp/home" MONO_REGISTRY_PATH="$tmp/machine"
# One test project at a time (-m:1): both open windows on the one virtual display, and run side by
# side a program of one now and then can't open it.
xvfb-run -a dotnet test Program.slnx --no-build -m:1 | tee "$tmp/test.log"
# One closing line for both test projects.
grep -oE 'Failed: +[0-9]+, Passed: +[0-9]+' "$tmp/test.log" |
  awk '{ f += $2; p += $4 } END { printf "tests: %d passed, %d failed\n", p, f }'
