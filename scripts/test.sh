#!/bin/bash
# Builds everything and runs the tests. The program's forms and modules keep process-wide state (open forms,
# the XMPP roster, the web API address), so each test class of ElmeTro.Tests runs in a test host of its own.
set -e
cd "$(dirname "$0")/.."
export MONO_IOMAP=all LANG=en_IN.UTF-8
dotnet build ElmeTro.slnx
# The tests run in a home of their own: Mono keeps the file dialogs' last folder (~/.mono/mwf_config) and the
# registry there, and a last folder that no longer exists stops the save dialog the export tests answer.
export HOME="$(mktemp -d)"
dotnet test --no-build tests/RTSlinkDLL.Tests
# The windows touch their controls from worker threads (CheckForIllegalCrossThreadCalls = False), which now and
# then crashes Mono's test host: a class that fails is run once more, and a second failure fails the run.
for class in $(grep -ho "^Public Class [A-Za-z]*Tests" tests/ElmeTro.Tests/*.vb | awk '{print $3}'); do
    filter="FullyQualifiedName~ElmeTro.Tests.$class."
    timeout 600 dotnet test --no-build tests/ElmeTro.Tests --filter "$filter" ||
        timeout 600 dotnet test --no-build tests/ElmeTro.Tests --filter "$filter"
done
