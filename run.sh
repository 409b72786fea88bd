#!/bin/bash
# Starts renovation under Mono: ./run.sh ARGS... (I30, I40, or frmPccI80's KEY=VALUE arguments).
here=$(cd "$(dirname "$0")" && pwd)
program="$here/src/bin/Debug/net48/renovation.exe"
# The code builds its paths with backslashes; the stand-ins in stubs/ (explorer) come first on PATH.
export MONO_IOMAP=all
export PATH="$here/stubs:$PATH"
# The permit-service stand-in, started unless it runs already; the program reaches it as its proxy.
port=${DOCIMP_PORT:-8731}
listening() { (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; }
if ! listening; then
  nohup mono "$here/stubs/DocImp/bin/Debug/net48/DocImp.exe" "$port" "$here/src/bin/Debug/net48/docimp" </dev/null >/dev/null 2>&1 &
  for _ in $(seq 100); do listening && break; sleep 0.1; done
fi
export http_proxy="http://127.0.0.1:$port"
if [ -z "$DISPLAY" ]; then
  exec xvfb-run -a mono "$program" "$@"
fi
exec mono "$program" "$@"
