#!/usr/bin/env bash
# Builds everything and runs all tests under Mono, with the stand-ins in stubs/ (see README.md).
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all PATH="$PWD/stubs:$PATH"
xvfb-run -a dotnet test tests/MyTools.Tests
