#!/usr/bin/env bash
# Starts the setup program with the stand-ins of stubs/: the sample directory (server MAIL01 of
# example.local), a store with its mailboxes, the COM+ catalog and the browser, all kept under
# STUB_STATE (default /tmp/spammover-stubs). Without a display it runs under Xvfb with openbox.
here=$(cd "$(dirname "$0")" && pwd)
state=${STUB_STATE:-/tmp/spammover-stubs}
mbx="$state/store/example.local/MBX"
mkdir -p "$mbx/testuser/Inbox" "$mbx/alice/Inbox" "$mbx/bob/Inbox" "$mbx/SystemMailbox{8C7D5A43-1D2E-4B7F-9C11-3E5F6A7B8C9D}/StoreEvents/GlobalEvents"
export COMPUTERNAME=MAIL01 USERDNSDOMAIN=example.local MONO_IOMAP=all \
  STUB_DIRECTORY_LDIF="$here/sample/directory.ldif" STUB_STORE_ROOT="$state/store" \
  STUB_COMPLUS_CATALOG="$state/complus-catalog.xml" STUB_BROWSER_LOG="$state/browser.log" \
  PATH="$here/browser:$PATH"
exe="$here/../001_WindowsApplication1/src/bin/Release/net48/WindowsApplication1.exe"
if [ -z "${DISPLAY:-}" ]; then
  exec xvfb-run -a -s "-screen 0 1024x768x24" bash -c 'openbox >/dev/null 2>&1 & sleep 1; exec mono "$0" "$@"' "$exe" "$@"
fi
exec mono "$exe" "$@"
