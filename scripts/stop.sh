#!/usr/bin/env bash
# Stops what scripts/start.sh started from the run directory (AUTOPROV_RUN, default run/): nginx and
# fastcgi-mono-server4. MariaDB stays up.
set -uo pipefail

ROOT=$(cd "$(dirname "$0")/.." && pwd)
cd "$ROOT"
RUN=${AUTOPROV_RUN:-run}
[ -d "$RUN" ] || exit 0
RUN=$(cd "$RUN" && pwd)

stop_pid() {   # name pidfile signal
    local pid
    [ -f "$2" ] || return 0
    pid=$(cat "$2")
    if [ -n "$pid" ] && kill -0 "$pid" 2>/dev/null; then
        echo "stopping $1 ($pid)"
        kill -"$3" "$pid" 2>/dev/null
        for _ in $(seq 1 20); do kill -0 "$pid" 2>/dev/null || break; sleep 0.5; done
        if kill -0 "$pid" 2>/dev/null; then kill -KILL "$pid" 2>/dev/null; fi
    fi
    rm -f "$2"
}

stop_pid nginx "$RUN/nginx/nginx.pid" QUIT
stop_pid fastcgi-mono-server4 "$RUN/fastcgi.pid" TERM
exit 0
