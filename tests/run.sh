#!/usr/bin/env bash
# Builds the solution and runs every test assembly under Mono, windows on a virtual X display. The runner is
# copied beside the program's tests, so the program's folder (Application.StartupPath) is that test folder.
set -e
cd "$(dirname "$0")/.."
dotnet build Talratra.slnx -nologo -v q
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
cp "$packages"/xunit.runner.console/2.9.3/tools/net472/* tests/AutomationServer.Tests/bin/Debug/net48/
export MONO_IOMAP=all
xvfb-run -a -s "-screen 0 1280x1024x24" mono tests/AutomationServer.Tests/bin/Debug/net48/xunit.console.exe \
  tests/*/bin/Debug/net48/*.Tests.dll -parallel none -noshadow
