# Sourced by start.sh and deliver.sh: the stand-ins' settings, with the sample directory (server
# MAIL01 of example.local) and a store with its mailboxes, kept under STUB_STATE
# (default /tmp/spammover-stubs).
here=$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)
state=${STUB_STATE:-/tmp/spammover-stubs}
mbx="$state/store/example.local/MBX"
mkdir -p "$mbx/testuser/Inbox" "$mbx/alice/Inbox" "$mbx/bob/Inbox" "$mbx/SystemMailbox{8C7D5A43-1D2E-4B7F-9C11-3E5F6A7B8C9D}/StoreEvents/GlobalEvents"
export COMPUTERNAME=MAIL01 USERDNSDOMAIN=example.local MONO_IOMAP=all \
  STUB_DIRECTORY_LDIF="$here/sample/directory.ldif" STUB_STORE_ROOT="$state/store" \
  STUB_COMPLUS_CATALOG="$state/complus-catalog.xml" STUB_BROWSER_LOG="$state/browser.log" \
  PATH="$here/browser:$PATH"
