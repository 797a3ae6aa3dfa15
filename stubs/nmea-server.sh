#!/bin/sh
# Stand-in for a GPS receiver: serves NMEA sentences, from a file or from standard input, line by
# line (one a second, each ending in CR LF) to the first TCP client on a loopback port.
# Usage: stubs/nmea-server.sh PORT [FILE]
if [ "$1" = --feed ]; then
    while IFS= read -r line; do printf '%s\r\n' "$line"; sleep 1; done < "$2"
    exit
fi
file=$2
if [ -z "$file" ]; then file=$(mktemp); cat > "$file"; fi
exec socat -U TCP-LISTEN:"$1",bind=127.0.0.1,reuseaddr EXEC:"$0 --feed $file"
