#!/bin/sh
# Stops the LanroRex web site that start.sh started, by the pids it wrote.
RUN_DIR=${LANROREX_RUN_DIR:-/tmp/lanrorex-web}

for name in nginx fastcgi; do
    if [ -f "$RUN_DIR/$name.pid" ]; then
        pid=$(cat "$RUN_DIR/$name.pid")
        kill "$pid" 2>/dev/null
        # Wait up to 10 seconds, so that start.sh can follow at once.
        n=0
        while kill -0 "$pid" 2>/dev/null && [ $n -lt 20 ]; do
            sleep 0.5
            n=$((n + 1))
        done
        rm -f "$RUN_DIR/$name.pid"
    fi
done
echo "LanroRex web site stopped."
