#!/usr/bin/env bash
# Delivers a message into a mailbox's Inbox as the mail store does, calling the registered event
# sinks (see StoreHost/StoreHost.vb):  bash stubs/deliver.sh <mailbox> <message.eml>
source "$(dirname "$0")/env.sh"
exec mono "$here/StoreHost/bin/Release/net48/StoreHost.exe" "file://./backofficestorage/example.local/MBX/$1/Inbox" "$2"
