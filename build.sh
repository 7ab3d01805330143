#!/usr/bin/env bash
# Builds both parts and runs all their tests under Mono. The tests run in a network namespace of
# their own that has only the loopback device, under a virtual X display; each test run gets its
# own settings, service records and event log in a fresh temporary folder.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build DalbeTix/tests/Tests.vbproj
dotnet build WelsaLio/tests/Tests.vbproj
runner=$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net472
# The client finds its Service/ folder beside the program that runs it: here, the test runner.
cp "$runner"/* DalbeTix/tests/bin/Debug/net48/
scratch=$(mktemp -d)
export XDG_DATA_HOME=$scratch/data XDG_CONFIG_HOME=$scratch/config MONO_EVENTLOG_TYPE=local:$scratch/eventlog MONO_IOMAP=all
unshare -n sh -ec "ip link set lo up
  xvfb-run -a mono DalbeTix/tests/bin/Debug/net48/xunit.console.exe DalbeTix/tests/bin/Debug/net48/SelneVik.Tests.dll -parallel none -noshadow
  mono $runner/xunit.console.exe WelsaLio/tests/bin/Debug/net48/WelsaLio.Tests.dll -parallel none -noshadow"
