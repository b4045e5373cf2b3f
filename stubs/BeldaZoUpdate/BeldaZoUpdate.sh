#!/bin/sh
# Stand-in for the updater BeldaZoUpdate.exe, a program this project doesn't hold, that 001's
# version check (CheckForExpiry.CheckForUpdate) starts with the new version and its download
# address. stubs/start.sh puts it where that start leads under Mono; it records the two arguments,
# one a line, in /tmp/beldazo-update.txt and updates nothing.
printf '%s\n' "$1" "$2" > /tmp/beldazo-update.txt
