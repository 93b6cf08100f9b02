' Stand-in for the mail store's part in calling a store event sink (the host's part, and no more):
'   mono StoreHost.exe <folder URL> <message.eml>
' saves the message into the folder as the store does when a message arrives, finds the
' registrations that apply (hidden storeeventreg items for onsyncsave in that folder, and those
' with MatchScope ANY in the store-wide folder StoreEvents/GlobalEvents of the SystemMailbox{...}
' mailbox), in priority order, creates each sink class as COM+ would (only when its application is
' installed), and calls OnSyncSave in the begin phase, then in the commit phase.
Imports Interop.adodb
Imports Interop.exoledb
Imports Stubs

Module StoreHost
    Private Const EVT_NEW_ITEM As Integer = 1
    Private Const EVT_IS_DELIVERED As Integer = 8
    Private Const EVT_SYNC_BEGIN As Integer = 16777216
    Private Const EVT_SYNC_COMMITTED As Integer = 33554432
    Private Const PROP_EVENTS As String = "http://schemas.microsoft.com/exchange/events/"

    Private Class EventInfo
        Implements IExStoreEventInfo, IExStoreDispEventInfo
        Private mRecord As Record

        Public Sub New(ByVal record As Record)
            mRecord = record
        End Sub

        Public ReadOnly Property EventRecord As Object Implements IExStoreDispEventInfo.EventRecord
            Get
                Return mRecord
            End Get
        End Property
    End Class

    ''' <summary>The sink classes and priorities of the folder's onsyncsave registrations.</summary>
    Private Function Registrations(ByVal folderUrl As String, ByVal storeWide As Boolean) As List(Of KeyValuePair(Of Double, String))
        Dim result As New List(Of KeyValuePair(Of Double, String))
        Dim rs As New Recordset
        rs.Open("SELECT """ & PROP_EVENTS & "SinkClass"", """ & PROP_EVENTS & "priority"" FROM scope('shallow traversal of """ & folderUrl & """') " &
                "WHERE ""DAV:ishidden"" = true AND ""DAV:contentclass"" = 'urn:content-class:storeeventreg' AND """ & PROP_EVENTS & "EventMethod"" = '*onsyncsave*'" &
                If(storeWide, " AND """ & PROP_EVENTS & "MatchScope"" = 'ANY'", ""))
        While Not rs.EOF
            result.Add(New KeyValuePair(Of Double, String)(Val(rs.Fields(PROP_EVENTS & "priority").Value & ""), rs.Fields(PROP_EVENTS & "SinkClass").Value & ""))
            rs.MoveNext()
        End While
        Return result
    End Function

    Function Main(ByVal args As String()) As Integer
        If args.Length <> 2 Then
            Console.Error.WriteLine("usage: StoreHost <folder URL> <message.eml>")
            Return 2
        End If
        Dim folder As Store.Location = Store.Resolve(args(0))
        If Not IO.Directory.Exists(folder.Path) Then Throw New IO.DirectoryNotFoundException("No such folder: " & args(0))
        Dim name As String = IO.Path.GetFileName(args(1))
        IO.File.Copy(args(1), IO.Path.Combine(folder.Path, name), True)
        Dim itemUrl As String = folder.FileUrl & "/" & name
        Console.WriteLine("delivered " & itemUrl)

        Dim found As List(Of KeyValuePair(Of Double, String)) = Registrations(folder.Url, False)
        For Each systemMailbox As String In IO.Directory.GetDirectories(IO.Path.GetDirectoryName(folder.MailboxPath), "SystemMailbox{*")
            Dim globalEvents As Store.Location = Store.Resolve(folder.FilePrefix.Substring(0, folder.FilePrefix.LastIndexOf("/"c) + 1) & IO.Path.GetFileName(systemMailbox) & "/StoreEvents/GlobalEvents")
            If IO.Directory.Exists(globalEvents.Path) Then found.AddRange(Registrations(globalEvents.Url, True))
        Next

        Dim catalog As New COMAdmin.COMAdminCatalog
        Dim sinks As New List(Of IExStoreSyncEvents)
        For Each registration As KeyValuePair(Of Double, String) In found.OrderBy(Function(r) r.Key)
            Dim sink As IExStoreSyncEvents = CType(catalog.CreateInstance(registration.Value), IExStoreSyncEvents)
            If sink Is Nothing Then
                Console.WriteLine("not installed: " & registration.Value)
            Else
                sinks.Add(sink)
            End If
        Next

        For Each phase As Integer In {EVT_SYNC_BEGIN, EVT_SYNC_COMMITTED}
            For Each sink As IExStoreSyncEvents In sinks
                ' An item that a begin phase moved or deleted is not committed.
                If Not Store.Exists(Store.Resolve(itemUrl)) Then Exit For
                Dim record As New Record
                record.Open(itemUrl, , ConnectModeEnum.adModeReadWrite)
                sink.OnSyncSave(New EventInfo(record), itemUrl, phase + EVT_IS_DELIVERED + EVT_NEW_ITEM)
                Console.WriteLine("called " & sink.GetType().FullName & If(phase = EVT_SYNC_BEGIN, " (begin)", " (commit)"))
                If record.State <> 0 Then record.Close()
            Next
        Next
        Return 0
    End Function
End Module
