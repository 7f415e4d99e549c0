#!/usr/bin/env bash
# Builds and runs the example under Mono; any arguments are handed on to it.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all PATH="$PWD/stubs:$PATH"
dotnet build examples/Example -o examples/Example/bin/run >/dev/null
mono examples/Example/bin/run/Example.exe "$@"
