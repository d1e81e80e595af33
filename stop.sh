#!/usr/bin/env bash
# Ends the processes that start.sh started, by the ids in .run/*.pid.
cd "$(dirname "$0")"
for f in .run/*.pid; do
  [ -f "$f" ] && kill "$(cat "$f")" 2>/dev/null
  rm -f "$f"
done
exit 0
