#!/usr/bin/env bash
# Stand-in for the file share \\fileserver.example\retail, which can't be had here. It links
# /fileserver.example to this checkout's stubs/fileserver.example, exports MONO_IOMAP=all (Mono then
# maps \\fileserver.example\... to /fileserver.example/...), and runs the command it is given,
# under xvfb-run when there is no display.
set -e
ln -sfn "$(cd "$(dirname "$0")" && pwd)/fileserver.example" /fileserver.example
export MONO_IOMAP=all
if [ -z "${DISPLAY:-}" ]; then
    exec xvfb-run -a "$@"
fi
exec "$@"
