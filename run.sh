#!/bin/bash
# Starts renovation under Mono: ./run.sh ARGS... (I30, I40, or frmPccI80's KEY=VALUE arguments).
here=$(cd "$(dirname "$0")" && pwd)
program="$here/src/bin/Debug/net48/renovation.exe"
# The code builds its paths with backslashes; the stand-ins in stubs/ (explorer) come first on PATH.
export MONO_IOMAP=all
export PATH="$here/stubs:$PATH"
if [ -z "$DISPLAY" ]; then
  exec xvfb-run -a mono "$program" "$@"
fi
exec mono "$program" "$@"
