#!/bin/bash
# Builds everything and runs all tests, with the registry (HOME, MONO_REGISTRY_PATH) in a
# temporary folder and a virtual X display for the dialogs.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build Program.slnx
tmp=$(mktemp -d)
mkdir -p "$tmp/home" "$tmp/machine"
export MONO_IOMAP=all DOTNET_CLI_HOME="${DOTNET_CLI_HOME:-$HOME}" HOME="$tmp/home" MONO_REGISTRY_PATH="$tmp/machine"
# -noreset: a Windows Forms program connects to the display, disconnects and connects again as it
# starts; were it the display's only client then, Xvfb would reset in between and the program
# could not open it. One test project at a time (-m:1).
status=0
xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" dotnet test Program.slnx --no-build -m:1 | tee "$tmp/test.log" || status=$?
# One closing line for both test projects, also when a test failed; then the exit status is not 0.
grep -oE 'Failed: +[0-9]+, Passed: +[0-9]+' "$tmp/test.log" |
  awk '{ f += $2; p += $4 } END { printf "tests: %d passed, %d failed\n", p, f }'
exit $status
