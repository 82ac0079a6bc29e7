#!/bin/bash
# Stand-in for the inverters and the serial adapter: starts the drive stand-in behind a
# pseudo-terminal and runs the program against it.
#
# Usage: bash stubs/start.sh [address:model:power[:fault] ...]   (default: 1:KE300:7.5 2:KE600:75)
# Env PORT: the port link (default /tmp/dorlalin-port). Needs a display (desktop or xvfb-run).
cd "$(dirname "$0")/.." || exit 1

PORT=${PORT:-/tmp/dorlalin-port}
DRIVES=("$@")
[ ${#DRIVES[@]} -gt 0 ] || DRIVES=(1:KE300:7.5 2:KE600:75)

if [ -z "$DISPLAY" ]; then
    echo "No display (\$DISPLAY is empty): run this on a desktop or under xvfb-run." >&2
    exit 1
fi

# Build what is missing or out of date.
if [ ! stubs/libttyioctl.so -nt stubs/ttyioctl.c ]; then
    gcc -shared -fPIC -O2 -o stubs/libttyioctl.so stubs/ttyioctl.c -ldl || exit 1
fi
for PROJECT in src/DORLALIN.vbproj stubs/DriveStandIn/DriveStandIn.vbproj; do
    LOG=$(dotnet build "$PROJECT" -nologo -v q 2>&1) || { echo "$LOG" >&2; echo "Build of $PROJECT failed." >&2; exit 1; }
done

# socat's EXEC splits the command at spaces and its addresses at colons, so the colons are escaped.
# With nofork the stand-in talks to the pty directly and keeps it open while the program closes
# and reopens the port; it does not remove the link when it ends, so the link is removed here.
STANDIN="mono stubs/DriveStandIn/bin/Debug/net48/DriveStandIn.exe --data src/Data"
for DRIVE in "${DRIVES[@]}"; do
    STANDIN="$STANDIN ${DRIVE//:/\\:}"
done
rm -f "$PORT"
socat pty,raw,echo=0,link="$PORT" EXEC:"$STANDIN",nofork &
STANDIN_PID=$!
trap 'kill $STANDIN_PID 2>/dev/null; wait $STANDIN_PID 2>/dev/null; rm -f "$PORT"' EXIT
trap 'exit 130' INT TERM

for i in $(seq 50); do
    [ -e "$PORT" ] && break
    kill -0 $STANDIN_PID 2>/dev/null || { echo "The inverter stand-in did not start." >&2; exit 1; }
    sleep 0.1
done
sleep 1
kill -0 $STANDIN_PID 2>/dev/null && [ -e "$PORT" ] || { echo "The inverter stand-in did not start." >&2; exit 1; }

echo "Inverter stand-in on $PORT: drives ${DRIVES[*]} - pick this port in Communication Settings"
LD_PRELOAD="$PWD/stubs/libttyioctl.so" MONO_IOMAP=all mono src/bin/Debug/net48/DORLALIN.exe
