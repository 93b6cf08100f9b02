' Drives a setup form that installs or removes a COM+ component and creates or deletes a hidden
' event-registration item in mailbox folders of the local mail server. On first activation the
' form checks whether the component is registered, loads the rule list from an INI file, and
' queries Active Directory through the ADSI OLE DB provider on cnn for mailboxes homed on this
' computer or on the cluster name typed in. Each mailbox is then probed through the ExOLEDB
' provider, and rows that already hold the item are ticked. System mailboxes fill the store-wide
' list ListView1, and all other mailboxes fill the per-mailbox list ListView3. A user tick only
' paints a row red as pending; the Change buttons later walk the red rows and call
' CreateRegistrationItem or RemoveItem, with StartAction and EndAction wrapping each long action
' and setting the status bar.
Imports System.DirectoryServices
Imports Interop.adodb

Public Class InstAllForm
    ''' <summary>
    ''' Sort state for ListView1 and ListView3. The constructor replaces both sorters, and
    ''' HandleColumnClick reuses them so the sort column and direction carry over from one click to
    ''' the next.
    ''' </summary>
    Private lvwColumnSorter1 As New ListViewColumnSorter
    Private lvwColumnSorter3 As New ListViewColumnSorter
    Private intLastSelectedItemIndex1 As Integer = -1
    Private intLastSelectedItemIndex3 As Integer = -1

    ''' <summary>
    ''' Directory connection. Load opens it once with the adsDSOobject provider and leaves it open,
    ''' and GetUsersWithMailboxes, GetClusterName and GetADMailEnabledRecipients all run their
    ''' commands on it.
    ''' </summary>
    Public cnn As New Connection
    ''' <summary>
    ''' Store connection kept closed between uses. Load only sets its ExOLEDB provider;
    ''' CheckItemExists opens it on a folder URL and closes it again before returning.
    ''' </summary>
    Public cnn1 As New Connection
    Public Const strDlm As String = " / "
    ''' <summary>
    ''' True when the command line starts with -b or /b. In that case the first activation loads
    ''' everything and then closes the form.
    ''' </summary>
    Public blnBatchMode As Boolean
    Public FolderURL As String
    Public FolderURL1 As String
    Public FolderPath As String
    Public ComputerName As String
    Public msg As String
    Public strSearchRoot As String
    ''' <summary>
    ''' Limits the setup in InstAllForm_Activated to the first activation. It also gates
    ''' HandleAction.
    ''' </summary>
    Public blnNotFirstTime As Boolean
    ''' <summary>
    ''' Recomputed from txtClusterName at each mailbox scan. When the name is non-empty, mailboxes
    ''' homed on the cluster name are accepted as well as those homed on this computer.
    ''' </summary>
    Public blnIsClusterNode As Boolean
    Public ClusterName As String
    Public DomainDNSName As String

    ''' <summary>
    ''' When False, both ItemCheck handlers ignore check changes. Code lowers it while it fills or
    ''' changes the lists, so that only real user clicks mark rows as pending.
    ''' </summary>
    Private blnInteractive As Boolean

    ''' <summary>
    ''' Property names that CreateRegistrationItem writes onto each registration item. The content
    ''' class marks the item as a store event registration.
    ''' </summary>
    Const PROP_CONTENTCLASS As String = "urn:content-class:storeeventreg"
    Const PROP_EVENTMETHOD As String = "http://schemas.microsoft.com/exchange/events/EventMethod"
    Const PROP_SINKCLASS As String = "http://schemas.microsoft.com/exchange/events/SinkClass"
    Const PROP_PRIORITY As String = "http://schemas.microsoft.com/exchange/events/priority"
    Const PROP_MATCHSCOPE As String = "http://schemas.microsoft.com/exchange/events/MatchScope"
    Const PROP_CRITERIA As String = "http://schemas.microsoft.com/exchange/events/criteria"
    Const PROP_ENABLED As String = "http://schemas.microsoft.com/exchange/events/enabled"

    ''' <summary>
    ''' Sets up the designer controls first, because the sorters can only be attached to ListView1
    ''' and ListView3 once those controls exist.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        lvwColumnSorter1 = New ListViewColumnSorter
        ListView1.ListViewItemSorter = lvwColumnSorter1
        lvwColumnSorter3 = New ListViewColumnSorter
        ListView3.ListViewItemSorter = lvwColumnSorter3
    End Sub

    ''' <summary>
    ''' Works out the host and domain names, the two folder URL roots and the catalog search root,
    ''' then opens the directory connection. Because of On Error Resume Next, any failing step
    ''' simply leaves its field empty and the form still opens.
    ''' </summary>
    Private Sub InstAllForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim ads As New ActiveDs.ADSystemInfo
        Dim nts As New ActiveDs.WinNTSystemInfo
        On Error Resume Next

        blnBatchMode = False

        ' Interaction.Command returns the raw argument text. Any text of two or more characters
        ' that starts with -b or /b selects batch mode, for example "/b" or "-batch".
        If Interaction.Command().Length > 1 Then
            If (Interaction.Command().StartsWith("-b") = True) Or (Interaction.Command().StartsWith("/b") = True) Then
                blnBatchMode = True
            End If
        End If

        Me.Text = "SpamMover setup (DEMO)"

        If blnBatchMode = True Then
            Me.Text = Me.Text & " - batch mode"
        End If

        ShortComputerName = nts.ComputerName
        DomainDNSName = ads.DomainDNSName
        ' The fully qualified host name is the short computer name joined to the AD DNS domain
        ' with a dot. Both URL roots below are built from it.
        ComputerName = ShortComputerName & "." & DomainDNSName
        blnIsClusterNode = False
        ClusterName = ""

        FolderURL = "https://" & ComputerName & "/exadmin/" & DomainDNSName & "/mbx"
        FolderURL1 = "http://" & ComputerName & "/exchange"
        FolderPath = ""

        nts = Nothing
        ads = Nothing

        '====================== SPECIAL CASE: clustered servers

        Dim rootEntry As System.DirectoryServices.DirectoryEntry
        ' Reads dnshostname from the global catalog's RootDSE to address all later queries to that
        ' catalog server. If the read fails, Resume Next skips it and strSearchRoot keeps its
        ' previous value.
        rootEntry = New System.DirectoryServices.DirectoryEntry("GC://RootDSE")

        If Not rootEntry Is Nothing Then
            With rootEntry
                Dim rootDSE As String
                rootDSE = .Properties("dnshostname").Value.ToString
                strSearchRoot = "GC://" & rootDSE
            End With
            rootEntry = Nothing
        End If

        ' The connection is opened once here and shared for the life of the form; no code in this
        ' form closes it.
        With cnn
            .Provider = "adsDSOobject"
            .Open("Active Directory Provider")
        End With

        ' Only the provider is set here. CheckItemExists supplies the folder URL and opens and
        ' closes the connection on each call.
        cnn1.Provider = "ExOLEDB.DataSource"
    End Sub

    ''' <summary>
    ''' Activated fires every time the form regains focus, so the flag restricts this work to the
    ''' first activation. The order is: busy status, button state from the COM+ check, rules into
    ''' ListView2, then both mailbox lists. EndAction runs last so that AppStatus sees the final
    ''' install caption and rule count.
    ''' </summary>
    Private Sub InstAllForm_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        If blnNotFirstTime = False Then
            StartAction()
            blnNotFirstTime = True
            RefreshButtons()

            RestoreSettings(Me.ListView2)
            Me.RefreshFolderList("")

            ' In batch mode the form closes itself after the scan, through the same handler as the
            ' close button.
            If blnBatchMode = True Then
                Command2_Click(Nothing, Nothing)
            End If

            EndAction()
        End If
    End Sub

    Private Sub Command2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Dismisses the error pane and throws away the error log collected so far, so later runs start
    ''' with an empty txtErr.
    ''' </summary>
    Private Sub Command3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command3.Click
        Command3.Visible = False
        txtErr.Text = ""
        txtErr.Visible = False
    End Sub

    ''' <summary>
    ''' Fills one or both mailbox lists. Mode "SW" clears and fills ListView1, "PM" does the same
    ''' for ListView3, and "" does both. Every directory object that has a mailbox GUID and whose
    ''' home server matches is probed with CheckItemExists, and a result of 1 ticks its row. The
    ''' caller must have lowered blnInteractive, because setting Checked raises ItemCheck.
    ''' </summary>
    Sub GetUsersWithMailboxes(ByRef mode As String)
        'NOTE: cnn.Provider = "adsDSOobject"
        Dim cmm As Command
        Dim rs As Recordset
        Dim rs1 As Recordset
        Dim strSQL As String
        Dim strSQL1 As String
        Dim k As Integer
        Dim i As Integer
        Dim j As Integer
        Dim m As Integer
        Dim itmX As ListViewItem = New ListViewItem
        Dim IdentityName As String
        Dim NTname As String  'sAMAccountName
        Dim DisplayName As String
        Dim FirstName As String
        Dim Initials As String
        Dim LastName As String
        Dim EmailDomain As String
        Dim EmailAddress As String
        Dim EmailLocalPart As String
        Dim Alias1 As String
        Dim ExchServerName As String
        Dim rowCount As Long
        Dim PageSize As Long
        Dim PageOffset As Long
        Dim TotalPages As Long
        Dim lngRes As Integer
        Dim blnOneMorePage As Boolean

        On Error Resume Next

        If mode = "SW" Or mode = "" Then
            ListView1.Items.Clear()
        End If
        If mode = "PM" Or mode = "" Then
            ListView3.Items.Clear()
        End If

        PageSize = 999
        PageOffset = 0
        rowCount = PageOffset + PageSize
        blnOneMorePage = False
        ' MsExchMailboxGuid='*' keeps only objects that have a mailbox. Both user objects and
        ' system mailbox objects are included so that the store-wide list can be filled from the
        ' same rows.
        strSQL = "SELECT adspath, cn, displayname, msExchHomeServerName,mailNickName,mail,userAccountControl FROM '" & _
            strSearchRoot & "' WHERE MsExchMailboxGuid='*' AND (objectclass='user' OR objectclass='msExchSystemMailbox') ORDER BY cn"

        ' From this point errors are no longer suppressed. A failed query or a missing field
        ' aborts the scan and passes the error to the caller.
        On Error GoTo 0

        cmm = CreateObject("ADODB.Command")
        With cmm
            .ActiveConnection = cnn
            .CommandText = strSQL
            ' Runs a subtree search from the catalog root, chasing referrals, fetching rows in
            ' pages of 100, stopping at 30000 rows, with a 120-second timeout.
            .Properties("searchscope").Value = ActiveDs.ADS_SCOPEENUM.ADS_SCOPE_SUBTREE
            .Properties("cache results").Value = True
            .Properties("Chase Referrals").Value = ActiveDs.ADS_CHASE_REFERRALS_ENUM.ADS_CHASE_REFERRALS_ALWAYS
            .Properties("Page Size").Value = 100
            .Properties("Size Limit").Value = 30000
            .Properties("Timeout").Value = 120
        End With

        rs = Nothing

        rs = cmm.Execute

        lngRes = 0

        ' The cluster name is read from the text box at every scan, so whatever is typed there at
        ' refresh time controls which servers match.
        ClusterName = txtClusterName.Text.Trim()
        blnIsClusterNode = ClusterName.Length > 0

        ToolStripProgressBar1.Value = 0

        If rs.EOF = False Then
            ToolStripProgressBar1.Minimum = 0
            ' RecordCount sets the progress maximum, and the bar advances by one per directory row
            ' whether or not the row is listed.
            ToolStripProgressBar1.Maximum = rs.RecordCount

            While rs.EOF = False
                ToolStripProgressBar1.Value = ToolStripProgressBar1.Value + 1
                ' msExchHomeServerName is a distinguished name, and the text after its last CN= is
                ' taken as the server name: "…/CN=SERVERS/CN=MAIL1" gives MAIL1. At least two
                ' characters must follow CN=; otherwise the whole string is kept and matches no
                ' server.
                ExchServerName = UCase(rs.Fields("msExchHomeServerName").Value.ToString() & "")
                i = InStrRev(ExchServerName, "CN=", -1, CompareMethod.Binary)
                If i > 0 And i + 3 < Len(ExchServerName) Then
                    ExchServerName = Mid$(ExchServerName, i + 3)
                End If
                ' Both comparisons ignore case. When no cluster name is set, only mailboxes on
                ' ShortComputerName are listed.
                If StrComp(ExchServerName, ShortComputerName, CompareMethod.Text) = 0 Or _
                    (blnIsClusterNode = True And StrComp(ExchServerName, ClusterName, CompareMethod.Text) = 0) Then

                    DisplayName = rs.Fields("DisplayName").Value & ""
                    FirstName = ""
                    LastName = ""
                    NTname = rs.Fields("mailNickName").Value & ""
                    IdentityName = rs.Fields("cn").Value.ToString() & ""
                    Initials = ""
                    EmailAddress = ""
                    EmailAddress = rs.Fields("mail").Value.ToString() & ""

                    EmailLocalPart = EmailAddress
                    EmailDomain = EmailAddress
                    ' Splits the address at the first @: "box1@dom" gives local part box1 and
                    ' domain dom. When there is no @, or the address starts with @, both parts
                    ' keep the whole address.
                    i = InStr(EmailLocalPart, "@")
                    If i > 1 Then
                        EmailLocalPart = Mid$(EmailLocalPart, 1, i - 1)
                        EmailDomain = Mid$(EmailDomain, i + 1)
                    End If
                    strSQL1 = "SystemMailbox{"

                    ' A mail alias starting with SystemMailbox{ (case ignored) is handled as a
                    ' store system mailbox. Such a mailbox is probed under
                    ' StoreEvents/GlobalEvents and shown in the store-wide list; every other
                    ' mailbox is probed in its inbox.
                    If StrComp(Mid$(NTname, 1, Len(strSQL1)), strSQL1, CompareMethod.Text) = 0 Then
                        'this the first mailbox created on this server:
                        lngRes = -1

                        ' Probe chain: alias under FolderURL, alias under FolderURL1, then mail
                        ' local part under each root. Each later probe runs only while the result
                        ' is still -1, meaning the earlier attempt failed. A result of 0 (folder
                        ' reached, no item) or 1 (item found) ends the chain.
                        If NTname <> "" Then
                            If lngRes = -1 Then
                                strSQL1 = FolderURL & "/" & NTname
                                If EmailLocalPart <> "" Then
                                    ' per-mailbox folder on a mailbox server from DARES temnplate
                                    lngRes = CheckItemExists(strSQL1, "StoreEvents/GlobalEvents", "SpamMover.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False, cnn1)
                                    If lngRes = -1 Then
                                        strSQL1 = FolderURL1 & "/" & NTname
                                        lngRes = CheckItemExists(strSQL1, "StoreEvents/GlobalEvents", "SpamMover.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False, cnn1)
                                    End If
                                Else
                                    ' store-wide folder on a dedicated CAS from DARES template
                                    lngRes = CheckItemExists(strSQL1, "StoreEvents/GlobalEvents", "SpamMover.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False, cnn1)
                                    If lngRes = -1 Then
                                        strSQL1 = FolderURL1 & "/" & NTname
                                        ' Passes True, so only this last alias attempt writes its
                                        ' failure to txtErr; earlier failures stay silent because
                                        ' a fallback follows.
                                        lngRes = CheckItemExists(strSQL1, "StoreEvents/GlobalEvents", "SpamMover.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", True, cnn1)
                                    End If
                                End If
                            End If
                        End If
                        If EmailLocalPart <> "" Then
                            If lngRes = -1 Then
                                strSQL1 = FolderURL & "/" & EmailLocalPart
                                lngRes = CheckItemExists(strSQL1, "StoreEvents/GlobalEvents", "SpamMover.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False, cnn1)
                                If lngRes = -1 Then
                                    strSQL1 = FolderURL1 & "/" & EmailLocalPart
                                    ' Last probe of the chain; its failure is logged.
                                    lngRes = CheckItemExists(strSQL1, "StoreEvents/GlobalEvents", "SpamMover.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", True, cnn1)
                                End If
                            End If
                        End If
                        If mode = "SW" Or mode = "" Then
                            itmX = ListView1.Items.Add(DisplayName)
                            ' The tick mirrors whether the item was found. A chain that ends at -1
                            ' leaves the row unticked and shows no sign of the failure apart from
                            ' the logged text.
                            itmX.Checked = (lngRes = 1)
                            itmX.SubItems.Add(EmailAddress)
                        End If
                    Else
                        ' Per-mailbox case. The chain is the same, but "inbox" makes
                        ' CheckItemExists look up the mailbox's inbox URL before searching it.
                        lngRes = -1

                        If NTname <> "" Then
                            If lngRes = -1 Then
                                strSQL1 = FolderURL & "/" & NTname
                                If EmailLocalPart <> "" Then
                                    ' per-mailbox folder on a mailbox server from DARES temnplate
                                    lngRes = CheckItemExists(strSQL1, "inbox", "SpamMover.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False, cnn1)
                                    If lngRes = -1 Then
                                        strSQL1 = FolderURL1 & "/" & NTname
                                        lngRes = CheckItemExists(strSQL1, "inbox", "SpamMover.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False, cnn1)
                                    End If
                                Else
                                    ' store-wide folder on a dedicated CAS from DARES template
                                    lngRes = CheckItemExists(strSQL1, "inbox", "SpamMover.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False, cnn1)
                                    If lngRes = -1 Then
                                        strSQL1 = FolderURL1 & "/" & NTname
                                        lngRes = CheckItemExists(strSQL1, "inbox", "SpamMover.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", True, cnn1)
                                    End If
                                End If
                            End If
                        End If
                        If EmailLocalPart <> "" Then
                            If lngRes = -1 Then
                                strSQL1 = FolderURL & "/" & EmailLocalPart
                                lngRes = CheckItemExists(strSQL1, "inbox", "SpamMover.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False, cnn1)
                                If lngRes = -1 Then
                                    strSQL1 = FolderURL1 & "/" & EmailLocalPart
                                    lngRes = CheckItemExists(strSQL1, "inbox", "SpamMover.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", True, cnn1)
                                End If
                            End If
                        End If
                        If mode = "PM" Or mode = "" Then
                            itmX = ListView3.Items.Add(DisplayName)
                            ' A row is bolded when both its cn and its alias contain TEST,
                            ' ignoring case. Bold rows are the only ones ListView3_ItemCheck and
                            ' cmdCheckAll_Click allow to change once the component is installed.
                            If InStr(1, IdentityName, "TEST", CompareMethod.Text) > 0 And InStr(1, NTname, "TEST", CompareMethod.Text) > 0 Then
                                itmX.Font = New Font(itmX.Font, FontStyle.Bold)
                            End If
                            itmX.Checked = (lngRes = 1)
                            itmX.SubItems.Add(EmailAddress)
                            itmX.SubItems.Add(NTname)

                            'Check if user is disabled
                            Dim intFlags As Integer
                            ' Bit 2 of userAccountControl is tested; rows with it set get
                            ' "disabled" in the fourth column, and all others get an empty cell so
                            ' every row has the same column count.
                            intFlags = CInt(rs.Fields("userAccountControl").Value)

                            If (intFlags And 2) <> 0 Then
                                itmX.SubItems.Add("disabled")
                            Else
                                itmX.SubItems.Add("")
                            End If
                        End If
                    End If
                End If
                rs.MoveNext()
                lngRes += 1
            End While

            ' Resets the bar only after rows were read; with an empty result it stays at the zero
            ' set before the loop.
            ToolStripProgressBar1.Value = 0

        End If
        rs.Close()

        If mode = "SW" Or mode = "" Then
            ' Column 0 is preset to descending before HandleColumnClick is called for column 0, so
            ' every refresh ends in the same sort state regardless of the column the user sorted
            ' by last.
            lvwColumnSorter1.SortColumn = 0
            lvwColumnSorter1.Order = SortOrder.Descending
            HandleColumnClick(0, lvwColumnSorter1, ListView1)
        End If
        If mode = "PM" Or mode = "" Then
            lvwColumnSorter3.SortColumn = 0
            lvwColumnSorter3.Order = SortOrder.Descending
            HandleColumnClick(0, lvwColumnSorter3, ListView3)
        End If
        rs = Nothing
        cmm = Nothing
    End Sub

    ''' <summary>
    ''' Returns 1 when the target folder has a direct child whose DAV:displayname equals sName and
    ''' that also matches Filter; 0 when the folder opens but has no such child; -1 on any error.
    ''' With "inbox", the folder is the URL in the mailbox's httpmail:inbox field; otherwise
    ''' SubFolderName is appended to sParentUrl. cn is opened on the URL and closed on every exit
    ''' path, so a shared connection such as cnn1 comes back closed.
    ''' </summary>
    Function CheckItemExists(ByVal sParentUrl As String, ByVal SubFolderName As String, ByVal sName As String, _
                                ByVal Filter As String, ByVal ShowErrors As Boolean, ByVal cn As Connection) As Integer

        'ShowErrors - if False, do not report errors and pass control to the caller proc
        'NOTE: "cn" can be.  Just should be an unopen connection object
        Dim CnCreated As Boolean, rs As New Recordset, rc As New Record, rc1 As New Record, strSQL As String
        Dim FolderPath As String

        Err.Clear()
        On Error GoTo cout
        ' Preset to -1 so that a jump to cout before the query finishes still returns the failure
        ' value.
        CheckItemExists = -1

        FolderPath = sParentUrl

        CnCreated = False

        ' A missing connection, or an object that is not a Connection, is replaced by a new
        ' ExOLEDB connection. CnCreated records that it belongs to this call only.
        If Not (Not cn Is Nothing And TypeName(cn) = "Connection") Then
            cn = CreateObject("ADODB.Connection")
            cn.Provider = "ExOLEDB.DataSource"
            CnCreated = True
        End If

        cn.ConnectionString = FolderPath

        cn.Open(FolderPath, "", "")

        ' For the inbox, the mailbox record is opened read-only and its httpmail:inbox field
        ' supplies the folder URL. If the record has no fields, FolderPath stays the mailbox URL.
        If StrComp(SubFolderName, "inbox", CompareMethod.Text) = 0 Then
            rc1.Open(FolderPath, cn, ConnectModeEnum.adModeRead)
            If rc1.Fields.Count > 0 Then
                FolderPath = rc1.Fields("urn:schemas:httpmail:inbox").Value.ToString()
            End If
            rc1.Close()
        Else
            FolderPath = FolderPath & "/" & SubFolderName
        End If

        ' Opening the folder as a record fails for a missing folder. The error jumps to cout, so
        ' the result stays -1 instead of becoming a false 0.
        rc.Open(FolderPath, cn, ConnectModeEnum.adModeRead)

        ' Builds a shallow-traversal query that looks only at direct children of FolderPath.
        ' Single quotes in sName are doubled, so O'Neil becomes 'O''Neil'. Filter is appended as
        ' given and must therefore start with AND, as every caller's does.
        strSQL = "select "
        strSQL = strSQL & " ""DAV:displayname"""
        strSQL = strSQL & " from scope ('shallow traversal of """ & FolderPath & """') "
        strSQL = strSQL & " WHERE ""DAV:displayname"" = '" & Replace(sName, "'", "''") & "'"
        strSQL = strSQL & Filter & ""

        rs.Open(strSQL, cn)

        ' Any row at all means a match; the row content is never read.
        If rs.EOF = True Then
            CheckItemExists = 0
        Else
            CheckItemExists = 1
        End If

        If rs.State <> 0 Then
            rs.Close()
        End If
        If rc.State <> 0 Then
            rc.Close()
        End If

' Reached both by the normal fall-through and by the error jump, so the cleanup below runs exactly
' once on every path.
cout:
        If cn.State <> 0 Then
            cn.Close()
        End If

        rs = Nothing
        rc = Nothing

        If CnCreated = True Then
            cn = Nothing
        End If

        ' Err still holds the error that caused the jump, so any failure overrides the result with
        ' -1. Logged entries carry a timestamp and the resolved folder path, and the newest entry
        ' goes at the top of txtErr.
        If Err.Number <> 0 Then
            CheckItemExists = -1

            If ShowErrors = True Then
                txtErr.Text = "[" & Now() & "] " & FolderPath & " - " & "ERROR: " & Err.Number & " " & Err.Description & vbCrLf & vbCrLf & txtErr.Text
            End If
        End If

    End Function

    ''' <summary>
    ''' Creates, or overwrites, a hidden item named itemName in the target folder and sets its
    ''' content class plus its event method, sink class, match scope, criteria and priority
    ''' properties inside a connection transaction. The target folder is resolved the same way as in
    ''' CheckItemExists. On success it returns the folder URL, not the item URL, and on failure it
    ''' returns "". Callers use "" as the signal to try the next URL root.
    ''' </summary>
    Function CreateRegistrationItem(ByVal FolderURL As String, ByVal SubFolderName As String, ByVal itemName As String _
        , ByVal EventMethod As String, ByVal SinkClass As String, ByVal MatchScope As String, ByVal Criteria As String _
        , ByVal Priority As String, Optional ByVal ShowErrors As Boolean = True) As String

        'NOTE: returns URL if an item is created
        'ShowErrors - iIf False, do not report errors and pass control to the caller proc

        Dim cn As New Connection
        Dim rc As New Record
        Dim strURL As String
        Dim lTrans As Integer

        Err.Clear()
        On Error GoTo cout
        CreateRegistrationItem = ""

        If (cn Is Nothing = False) AndAlso (rc Is Nothing = False) Then
            With cn

                .Provider = "exoledb.datasource"

                strURL = FolderURL

                .ConnectionString = strURL

                .Open(strURL, "", "")

                If StrComp(SubFolderName, "inbox", CompareMethod.Text) = 0 Then
                    rc.Open(strURL, cn, ConnectModeEnum.adModeRead)
                    If rc.Fields.Count > 0 Then
                        strURL = rc.Fields("urn:schemas:httpmail:inbox").Value.ToString()
                    End If
                    rc.Close()
                Else
                    strURL = strURL & "/" & SubFolderName
                End If

                ' lTrans holds the level returned by BeginTrans and is set back to 0 after commit.
                ' A non-zero value at cout therefore means the transaction is still open and gets
                ' rolled back.
                lTrans = .BeginTrans()

                ' adCreateOverwrite replaces an existing item of the same name, so registering a
                ' mailbox again rewrites the item instead of failing. adDelayFetchFields defers
                ' loading fields of the record being opened.
                rc.Open(strURL & "/" & itemName, cn, ConnectModeEnum.adModeReadWrite, RecordCreateOptionsEnum.adCreateOverwrite, RecordOpenOptionsEnum.adDelayFetchFields)

                With rc.Fields

                    .Item("DAV:contentclass").Value = PROP_CONTENTCLASS

                    .Item(PROP_EVENTMETHOD).Value = EventMethod
                    .Item(PROP_SINKCLASS).Value = SinkClass
                    .Item(PROP_MATCHSCOPE).Value = MatchScope
                    .Item(PROP_CRITERIA).Value = Criteria
                    .Item(PROP_PRIORITY).Value = Priority
                    ' Making the item hidden lets it match the ishidden = true filter that
                    ' CheckItemExists uses when probing for it.
                    .Item("DAV:ishidden").Value = True

                    ' Update writes all field values in one call. If it fails, control jumps to
                    ' cout before CommitTrans, and the rollback discards the new item.
                    .Update()

                End With

                rc.Close()

                .CommitTrans()
                lTrans = 0

                CreateRegistrationItem = strURL

            End With
        End If
cout:
        ' What is still open is closed here, and an unfinished transaction is rolled back.
        If rc.State <> 0 Then rc.Close()
        If lTrans > 0 Then cn.RollbackTrans()
        If cn.State <> 0 Then cn.Close()
        rc = Nothing
        cn = Nothing

        ' Any error clears the return value, even after a URL was assigned, so callers never see a
        ' success string from a failed run.
        If Err.Number <> 0 Then
            CreateRegistrationItem = ""
            If ShowErrors = True Then
                txtErr.Text = "[" & Now() & "] " & FolderURL & " - " & "ERROR: " & Err.Number & " " & Err.Description & vbCrLf & vbCrLf & txtErr.Text
            End If
        End If
    End Function

    ''' <summary>
    ''' Deletes itemName from the target folder, resolving the inbox the same way as
    ''' CheckItemExists. Returns True unless some step raises an error. A missing item makes the
    ''' open fail, so "already gone" also comes back as False, and callers probe again to tell the
    ''' two apart.
    ''' </summary>
    Function RemoveItem(ByVal FolderURL As String, ByVal SubFolderName As String, ByVal itemName As String, Optional ByVal ShowErrors As Boolean = True) As Boolean
        'ShowErrors - iIf False, do not report errors and pass control to the caller proc
        Dim cn As New Connection
        Dim rc As New Record
        Dim strURL As String

        Err.Clear()
        RemoveItem = True
        On Error GoTo cout

        If (cn Is Nothing = False) AndAlso (rc Is Nothing = False) Then
            With cn
                .Provider = "exoledb.datasource"

                strURL = FolderURL

                .ConnectionString = strURL

                ' Open without arguments uses the ConnectionString set just before.
                .Open()

                If StrComp(SubFolderName, "inbox", CompareMethod.Text) = 0 Then
                    rc.Open(strURL, cn, ConnectModeEnum.adModeRead)
                    If rc.Fields.Count > 0 Then
                        strURL = rc.Fields("urn:schemas:httpmail:inbox").Value.ToString()
                    End If
                    rc.Close()
                Else
                    strURL = strURL & "/" & SubFolderName
                End If

                ' Opening the item read-write before deleting it makes a missing item raise here
                ' rather than in DeleteRecord.
                rc.Open(strURL & "/" & itemName, cn, ConnectModeEnum.adModeReadWrite)

                ' The item URL is given explicitly, and False asks for a synchronous delete, so
                ' the outcome is known before cleanup runs.
                rc.DeleteRecord(strURL & "/" & itemName, False)

            End With
        End If

cout:
        If rc.State <> 0 Then rc.Close()
        If cn.State <> 0 Then cn.Close()
        rc = Nothing
        cn = Nothing
        If Err.Number <> 0 Then
            RemoveItem = False
            If ShowErrors = True Then
                txtErr.Text = "[" & Now() & "] " & FolderURL & " - " & "ERROR: " & Err.Number & " " & Err.Description & vbCrLf & vbCrLf & txtErr.Text
            End If
        End If
    End Function

    ''' <summary>
    ''' Looks up the current Windows user's person object by sAMAccountName and stores the server
    ''' name after the last CN= of its home server in ClusterName. ClusterName stays "" when no
    ''' object is found. Errors are not trapped, so a failed query reaches the caller.
    ''' </summary>
    Sub GetClusterName()
        ClusterName = ""
        Dim cmm As Command
        Dim rs As Recordset
        Dim strSQL As String
        Dim i As Integer
        Dim UserName As String

        UserName = GetUserName()

        strSQL = "SELECT msExchHomeServerName FROM '" & _
          strSearchRoot & "' WHERE objectcategory='person' AND sAMAccountName='" & _
          UserName & "'"

        cmm = CreateObject("ADODB.Command")
        With cmm
            .ActiveConnection = cnn
            .CommandText = strSQL
            .Properties("searchscope").Value = ActiveDs.ADS_SCOPEENUM.ADS_SCOPE_SUBTREE
            .Properties("cache results").Value = False
            .Properties("Chase Referrals").Value = ActiveDs.ADS_CHASE_REFERRALS_ENUM.ADS_CHASE_REFERRALS_ALWAYS
        End With

        rs = cmm.Execute

        If rs.EOF = False Then
            ' Uses the same CN= parsing as GetUsersWithMailboxes, including the rule that at least
            ' two characters must follow CN=.
            UserName = UCase(rs.Fields("msExchHomeServerName").Value & "")
            i = InStrRev(UserName, "CN=", -1, CompareMethod.Binary)
            If i > 0 And i + 3 < Len(UserName) Then
                UserName = Mid$(UserName, i + 3)
            End If
            ClusterName = UserName
        End If

        rs.Close()
        rs = Nothing
        cmm = Nothing

    End Sub

    Sub FillIdentityField()
        On Error Resume Next

        Dim s As String

        s = ""

        s = GetUserName()

        If Len(s) > 0 Then
            Dim DomainNetBIOSName As String

            DomainNetBIOSName = ""

            DomainNetBIOSName = GetDomainNetBIOSName()
            If Len(DomainNetBIOSName) > 0 Then
                s = DomainNetBIOSName & "\" & s
            End If
        End If

        txtIdent.Text = s

    End Sub

    Private Function GetUserName() As String
        Return System.Environment.UserName
    End Function

    Private Function GetDomainNetBIOSName() As String
        Return System.Environment.UserDomainName
    End Function

    ''' <summary>
    ''' Finds combo List1&lt;Index&gt; and text box txtSpamFolder&lt;Index&gt; by control name
    ''' inside GroupBox1, so those controls must keep these names. Choosing "delete" (case and
    ''' surrounding spaces ignored) puts [NULL] in the folder box and locks it; any other action
    ''' empties and unlocks the box. Nothing happens until the first activation has set
    ''' blnNotFirstTime.
    ''' </summary>
    Private Sub HandleAction(ByVal Index As String)
        If blnNotFirstTime = True Then
            Dim cmbTemp As ComboBox
            cmbTemp = CType(GroupBox1.Controls.Item("List1" & Index), ComboBox)
            Dim TextB As TextBox
            TextB = CType(GroupBox1.Controls.Item("txtSpamFolder" & Index), TextBox)

            If StrComp(Trim(cmbTemp.Text), "delete", CompareMethod.Text) = 0 Then
                TextB.Text = "[NULL]"
                TextB.Enabled = False
            Else
                TextB.Text = ""
                TextB.Enabled = True
            End If
        End If
    End Sub

    Private Sub List10_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        HandleAction("0")
    End Sub

    Private Sub List11_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        HandleAction("1")
    End Sub

    Private Sub List12_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        HandleAction("2")
    End Sub

    Private Sub List13_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        HandleAction("3")
    End Sub

    ''' <summary>
    ''' Looks up txtSpamTag&lt;Index&gt; and its matching combo and folder box by name. An empty tag
    ''' resets the combo to its first entry and disables both the combo and the folder box; any
    ''' non-blank tag enables both and keeps their values.
    ''' </summary>
    Private Sub HandleTag(ByVal Index As String)
        Dim cmbTemp As ComboBox
        Dim TextB As TextBox
        Dim TextC As TextBox

        TextC = CType(GroupBox1.Controls.Item("txtSpamTag" & Index), TextBox)
        cmbTemp = CType(GroupBox1.Controls.Item("List1" & Index), ComboBox)
        TextB = CType(GroupBox1.Controls.Item("txtSpamFolder" & Index), TextBox)

        If Trim(TextC.Text) = "" Then
            cmbTemp.SelectedIndex = 0
            cmbTemp.Enabled = False
            TextB.Text = ""
            TextB.Enabled = False
        Else
            cmbTemp.Enabled = True
            TextB.Enabled = True
        End If
    End Sub

    Private Sub txtSpamTag0_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        HandleTag("0")
    End Sub

    Private Sub txtSpamTag1_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        HandleTag("1")
    End Sub

    Private Sub txtSpamTag2_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        HandleTag("2")
    End Sub

    Private Sub txtSpamTag3_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        HandleTag("3")
    End Sub

    ''' <summary>
    ''' The label's Tag holds the address to open, and Tag must be set or ToString fails.
    ''' </summary>
    Private Sub ToolStripStatusLabel2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripStatusLabel2.Click
        System.Diagnostics.Process.Start("IEXPLORE.EXE", ToolStripStatusLabel2.Tag.ToString())
    End Sub

    ''' <summary>
    ''' Runs on every key or mouse release in the box. The "0" prefix makes an empty box parse as 0.
    ''' A value above 65535 is replaced by 65535, and anything below 1, including the empty box, is
    ''' shown as 0.
    ''' </summary>
    Private Sub HandlePriority()
        Dim i As Long

        i = CLng("0" & Trim(txtPriority.Text))

        If i > 65535 Then
            txtPriority.Text = "65535"
        End If

        If i < 1 Then
            txtPriority.Text = "0"
        End If

    End Sub

    Private Sub txtPriority_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPriority.KeyUp
        HandlePriority()
    End Sub

    Private Sub txtPriority_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtPriority.MouseUp
        HandlePriority()
    End Sub

    ''' <summary>
    ''' The button caption doubles as state: "Install" adds the COM+ application with the priority
    ''' text, and any other caption removes it. RefreshButtons then reads the real state back, and
    ''' the error pane opens only when something was logged.
    ''' </summary>
    Private Sub btnInstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInstall.Click
        StartAction()
        txtErr.Visible = False
        txtErr.Text = ""
        Command3.Visible = False

        If btnInstall.Text = "Install" Then
            AddComPlusApp("SpamMover", "", "", Trim(txtPriority.Text))
        Else
            RemoveComPlusApp("SpamMover")
        End If

        RefreshButtons()

        If txtErr.Text <> "" Then
            txtErr.Visible = True
            Command3.Visible = True
        Else
            txtErr.Visible = False
            Command3.Visible = False
        End If
        EndAction()
    End Sub

    ''' <summary>
    ''' Gives the indicator label the neutral back colour of ToolStripStatusLabel2. EndAction
    ''' compares the two colours to tell whether the status still has to be worked out.
    ''' </summary>
    Private Sub StartAction()
        Me.Cursor = Cursors.WaitCursor
        ToolStripStatusLabel4.BackColor = ToolStripStatusLabel2.BackColor
        ToolStripStatusLabel3.Text = "Status: unknown.  Please wait..."
    End Sub

    ''' <summary>
    ''' AppStatus runs only while the indicator still has the neutral colour from StartAction, so a
    ''' red or green status set during the action is kept.
    ''' </summary>
    Public Sub EndAction()

        If ToolStripStatusLabel4.BackColor = ToolStripStatusLabel2.BackColor Then
            AppStatus()
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Status comes from the install caption and the rule count. A missing component is reported
    ''' before an empty rule list, and green needs both an installed component and at least one rule
    ''' in ListView2.
    ''' </summary>
    Public Sub AppStatus()
        If btnInstall.Text = "Install" Then
            ToolStripStatusLabel3.Text = "Status: stopped. Reason: COM+ object is not installed."
            ToolStripStatusLabel4.BackColor = Color.Red
        ElseIf ListView2.Items.Count < 1 Then
            ToolStripStatusLabel3.Text = "Status: stopped. Reason: no rules."
            ToolStripStatusLabel4.BackColor = Color.Red
        Else
            ToolStripStatusLabel3.Text = "Status: started"
            ToolStripStatusLabel4.BackColor = Color.Green
        End If
    End Sub

    ''' <summary>
    ''' Three states. If the component is not registered and SpamMover.dll is absent from the
    ''' application folder, install and list buttons are disabled and the missing file is logged. If
    ''' it is not registered but the DLL exists, Install is offered. If it is registered, Uninstall
    ''' is offered and the priority is locked. Dir returns "" when the file is missing.
    ''' </summary>
    Public Sub RefreshButtons()
        Dim tmp As String

        If CheckComPlusAppExists("SpamMover") = False Then
            tmp = Dir(ThisApp.AppPath & "\SpamMover.dll")
            If tmp = "" Then
                btnInstall.Enabled = False
                cmdCheckAll.Enabled = False
                cmdCheckAllSW.Enabled = False
                txtErr.Text = "[" & Now() & "] File " & ThisApp.AppPath & "\SpamMover.dll not found. COM+ object installation is impossible." & vbCrLf & vbCrLf & txtErr.Text
                txtIdent.Visible = False
                txtPwd.Visible = False
                Label8.Text = "COM+ object ""SpamMover"" is not installed."
                txtPriority.Enabled = False
            Else
                ' While the component is not installed, both check-all buttons start as Uncheck
                ' All, matching the ItemCheck handlers that keep rows unticked in that state.
                cmdCheckAll.Text = "Uncheck All"
                cmdCheckAll.Enabled = True
                cmdCheckAllSW.Text = "Uncheck All"
                cmdCheckAllSW.Enabled = True
                btnInstall.Text = "Install"
                txtIdent.Visible = False
                txtPwd.Visible = False
                Label3.Visible = False
                Label2.Visible = False
                Label8.Text = "COM+ object ""SpamMover"" is not installed."
                txtPriority.Enabled = True
            End If
        Else
            cmdCheckAll.Enabled = True
            cmdCheckAllSW.Enabled = True
            btnInstall.Text = "Uninstall"
            Label8.Text = "COM+ object ""SpamMover"" is installed."
            txtPriority.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Rule captions cannot be edited in place; changes go through the rule dialog.
    ''' </summary>
    Private Sub ListView2_BeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles ListView2.BeforeLabelEdit
        e.CancelEdit = True
    End Sub

    ''' <summary>
    ''' Both click and selection change refresh the rule buttons, so keyboard selection updates them
    ''' too.
    ''' </summary>
    Private Sub ListView2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView2.Click, ListView2.SelectedIndexChanged
        btnEnable()
    End Sub

    ''' <summary>
    ''' Captions the shared dialog as a new rule before showing it modally. Errors are ignored so
    ''' the status is still restored by EndAction.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        On Error Resume Next

        StartAction()

        frmAddEdit.Text = "New Rule"

        ShowForm()

        EndAction()

    End Sub

    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        On Error Resume Next

        If Not ListView2.SelectedItems(0) Is Nothing Then
            ' blnRealClick is lowered while the dialog is filled and shown, so handlers that check
            ' it, such as txtClusterName_TextChanged, ignore text changes made by code. It is
            ' raised again afterwards.
            blnRealClick = False
            StartAction()

            frmAddEdit.Text = "Edit Rule"

            FillOutTheForm()

            ShowForm()

            EndAction()

            blnRealClick = True
        End If

    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim i As Integer
        Dim tempStr As String

        If Not ListView2.SelectedItems(0) Is Nothing Then

            ' Uses No as the default button, so pressing Enter keeps the rule.
            i = MsgBox("Are you sure you want to delete selected rule?", vbExclamation + vbYesNo + vbDefaultButton2)

            If i = vbYes Then

                StartAction()
                tempStr = Trim(ListView2.SelectedItems(0).SubItems(2).Text)

                ' After the row is removed, the whole rule section is erased from the INI file and
                ' rewritten from the remaining rows, then reloaded, so the file order and the list
                ' order stay the same.
                ListView2.Items.RemoveAt(ListView2.SelectedItems(0).Index)
                ProfileDeleteSection("SpamMover RuleSet1", ThisApp.AppPath & "\SpamMover.ini")

                SaveSettings(ListView2)
                RestoreSettings(ListView2)

                EndAction()
            End If
        End If
    End Sub

    Private Sub cmdDeleteAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteAll.Click
        Dim i As Integer

        i = MsgBox("Are you sure you want to delete all rules?", vbExclamation + vbYesNo + vbDefaultButton2)

        If i = vbYes Then
            StartAction()
            ' Erasing the section and then reloading leaves ListView2 empty without touching the
            ' rows one by one.
            ProfileDeleteSection("SpamMover RuleSet1", ThisApp.AppPath & "\SpamMover.ini")

            RestoreSettings(ListView2)

            EndAction()
        End If
    End Sub

    ''' <summary>
    ''' Moves the selected row by swapping subitem texts with its neighbour; the items themselves
    ''' stay in place, so only the text changes position. The first row cannot move up and the last
    ''' cannot move down. The list is saved and reloaded so that the INI order follows, and then the
    ''' neighbour's position is selected.
    ''' </summary>
    Private Sub MoveListViewItem(ByRef lv As ListView, ByVal moveUp As Boolean)
        Dim tempStr As String
        Dim j As Integer
        Dim i As Integer

        With lv
            i = .SelectedItems(0).Index

            If moveUp = True Then
                If i = 0 Then Exit Sub
                'move up
                For j = 0 To .Items.Item(i).SubItems.Count - 1
                    tempStr = .Items.Item(i - 1).SubItems(j).Text
                    .Items.Item(i - 1).SubItems(j).Text = .Items.Item(i).SubItems(j).Text
                    .Items.Item(i).SubItems(j).Text = tempStr
                Next j

                SaveSettings(lv)
                RestoreSettings(lv)

                .Items(i - 1).Selected = True
                .Items(i - 1).EnsureVisible()
                .Refresh()
                .Focus()

            Else
                If i = .Items.Count - 1 Then Exit Sub
                'move down
                For j = 0 To .Items.Item(i).SubItems.Count - 1
                    tempStr = .Items.Item(i + 1).SubItems(j).Text
                    .Items.Item(i + 1).SubItems(j).Text = .Items.Item(i).SubItems(j).Text
                    .Items.Item(i).SubItems(j).Text = tempStr
                Next j

                SaveSettings(lv)
                RestoreSettings(lv)

                .Items(i + 1).Selected = True
                .Items(i + 1).EnsureVisible()
                .Refresh()
                .Focus()
            End If
        End With

        btnEnable()

    End Sub

    Private Sub cmdMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMoveUp.Click
        MoveListViewItem(ListView2, True)
    End Sub

    Private Sub cmdMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMoveDown.Click
        MoveListViewItem(ListView2, False)
    End Sub

    Public Sub ShowForm()
        ' ShowDialog fails on a form that is already visible. cmdEdit does not show frmAddEdit first:
        ' under Mono, ShowDialog disables every form it finds open, a form shown before among them.
        frmAddEdit.Visible = False

        'load form in modal mode:
        frmAddEdit.ShowDialog()
        ' frmAddEdit ends with Hide, after which Mono does not enable the forms ShowDialog disabled.
        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' Sets the rule buttons from the selection. Delete All needs any row, Delete and Edit need a
    ''' selected row, Up needs it below the first row and Down needs it above the last. Example:
    ''' selecting the third of five rows enables both moves.
    ''' </summary>
    Public Sub btnEnable()
        Dim SelectedPosition As Long
        Dim i As Long

        SelectedPosition = 0
        i = 0

        On Error Resume Next
        With Me
            i = .ListView2.SelectedItems.Count
            .cmdDeleteAll.Enabled = .ListView2.Items.Count > 0

            If i > 0 Then
                SelectedPosition = .ListView2.SelectedItems(0).Index
                .cmdDelete.Enabled = True
                .cmdEdit.Enabled = True
                .cmdMoveUp.Enabled = SelectedPosition > 0
                .cmdMoveDown.Enabled = SelectedPosition < (.ListView2.Items.Count - 1)
            Else
                SelectedPosition = -1
                .cmdDelete.Enabled = False
                .cmdEdit.Enabled = False
                .cmdMoveUp.Enabled = False
                .cmdMoveDown.Enabled = False
            End If

        End With
    End Sub

    ''' <summary>
    ''' Writes the chosen folder to the INI file and then reads it back into the text box, so the
    ''' box shows what was actually stored. Cancel leaves both the file and the box unchanged.
    ''' </summary>
    Private Sub btnPickUpChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPickUpChange.Click
        On Error Resume Next
        Dim Section As String
        Dim Key As String
        Dim sRes As String

        With FolderBrowserDialog1
            .RootFolder = Environment.SpecialFolder.MyComputer
            .SelectedPath = txtPickup.Text
            .Description = "Select Exchange Server Replay directory"
            If .ShowDialog <> DialogResult.OK Then Exit Sub
            Section = "SpamMover PickupDir"
            Key = "Path"

            ProfileSaveItem(Section, Key, .SelectedPath, sIniFile)
            sRes = ProfileGetItem(Section, Key, "", sIniFile)
            txtPickup.Text = sRes
        End With
    End Sub

    Private Sub txtPickup_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPickup.TextChanged

    End Sub

    ''' <summary>
    ''' Reloads the lists for mode and opens the error pane when anything was logged. It disables
    ''' the matching Change button because freshly loaded rows have nothing pending, and shows msg
    ''' when it is set.
    ''' </summary>
    Private Sub RefreshFolderList(ByRef mode As String)
        StartAction()

        GetLists(mode)

        If txtErr.Text <> "" Then
            txtErr.Visible = True
            Command3.Visible = True
        Else
            txtErr.Visible = False
            Command3.Visible = False
        End If

        If mode = "SW" Or mode = "" Then
            btnChangeSW.Enabled = False
        End If

        If mode = "PM" Or mode = "" Then
            btnChange.Enabled = False
        End If


        If msg <> "" Then
            MsgBox(msg, vbExclamation, Me.Text)
        End If

        EndAction()
    End Sub

    Sub GetLists(ByRef mode As String)
        'mode can be:
        '"PM" = per-mailbox
        '"SW" = store-wide
        '"" = both
        frmAddEdit.txtEmailAddresses.Text = ""
        ' The recipient list in frmAddEdit is rebuilt on every refresh, whatever the mode.
        frmAddEdit.ListView4.Items.Clear()

        ' Both scans run with blnInteractive False, so ticks set from probe results do not paint
        ' rows red as pending.
        blnInteractive = False
        GetUsersWithMailboxes(mode)
        GetADMailEnabledRecipients()
        blnInteractive = True

    End Sub

    Private Sub ListView1_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView1.ColumnClick
        HandleColumnClick(e.Column, lvwColumnSorter1, ListView1)
    End Sub

    Private Sub ListView3_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView3.ColumnClick
        HandleColumnClick(e.Column, lvwColumnSorter3, ListView3)
    End Sub

    ''' <summary>
    ''' Clears the log first so that only errors from this refresh are shown.
    ''' </summary>
    Private Sub cmdRefreshSW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefreshSW.Click
        txtErr.Text = ""
        txtErr.Visible = False
        Command3.Visible = False
        Me.RefreshFolderList("SW")
    End Sub

    Private Sub cmdRefreshFolders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefreshFolders.Click
        txtErr.Text = ""
        txtErr.Visible = False
        Command3.Visible = False
        Me.RefreshFolderList("PM")
    End Sub

    ''' <summary>
    ''' Applies pending changes in ListView1; only rows painted red by a user change are touched. A
    ''' ticked row gets a registration item under StoreEvents/GlobalEvents with match scope ANY, and
    ''' an unticked row has it removed. Success turns the row black. A failed create with logged
    ''' text unticks the row and opens the error pane.
    ''' </summary>
    Sub subRegisterSW()
        txtErr.Text = ""
        Dim blnres As Boolean
        Dim strRes As String
        Dim i As Integer
        Dim iCnt As Integer
        Dim j As Integer
        Dim itm As String
        Dim EmailDomain As String
        Dim EmailLocalPart As String
        Dim dn As String

        Const SubDir As String = "StoreEvents/GlobalEvents"

        iCnt = ListView1.Items.Count - 1
        ToolStripProgressBar1.Minimum = 0
        ToolStripProgressBar1.Maximum = iCnt + 1
        For i = 0 To iCnt
            ToolStripProgressBar1.Value = i + 1

            If ListView1.Items(i).ForeColor = Color.Red Then
                dn = Trim(ListView1.Items(i).Text)
                itm = Trim(ListView1.Items(i).SubItems(1).Text)
                ' Splits at the last @ here, whereas loading split at the first, so the two differ
                ' only for addresses that contain more than one @.
                j = InStrRev(itm, "@")

                EmailLocalPart = itm
                EmailDomain = itm

                If j > 1 Then
                    EmailLocalPart = Mid$(EmailLocalPart, 1, j - 1)
                    EmailDomain = Mid$(EmailDomain, j + 1)
                End If

                If ListView1.Items(i).Checked = True Then

                    strRes = ""

                    If (EmailLocalPart <> "" And EmailDomain <> "") Then
                        itm = "http://" & ComputerName & "/exadmin/" & EmailDomain & "/mbx/" & EmailLocalPart
                        strRes = CreateRegistrationItem(itm, SubDir, "SpamMover.reg", "onsyncsave" _
                                                        , "SpamMover.SpamMover.SpamMoverCls", "ANY", " WHERE ""DAV:ishidden"" = FALSE", txtPriority.Text, False)
                    End If
                    ' Falls back to the local part under FolderURL. Errors are logged only when
                    ' the row has no display name, because otherwise one more attempt follows.
                    If EmailLocalPart <> "" AndAlso strRes = "" Then
                        itm = FolderURL & "/" & EmailLocalPart

                        'test if it is store-wide (on CAS server)

                        If dn = "" Then
                            strRes = CreateRegistrationItem(itm, SubDir, "SpamMover.reg", "onsyncsave" _
                                                  , "SpamMover.SpamMover.SpamMoverCls", "ANY", " WHERE ""DAV:ishidden"" = FALSE", txtPriority.Text, True)
                        Else
                            strRes = CreateRegistrationItem(itm, SubDir, "SpamMover.reg", "onsyncsave" _
                                                , "SpamMover.SpamMover.SpamMoverCls", "ANY", " WHERE ""DAV:ishidden"" = FALSE", txtPriority.Text, False)
                        End If
                    End If
                    ' The last attempt uses the display name as the folder name and logs its
                    ' failure.
                    If dn <> "" AndAlso strRes = "" Then
                        itm = FolderURL & "/" & dn
                        strRes = CreateRegistrationItem(itm, SubDir, "SpamMover.reg", "onsyncsave" _
                                              , "SpamMover.SpamMover.SpamMoverCls", "ANY", " WHERE ""DAV:ishidden"" = FALSE", txtPriority.Text, True)
                    End If

                    If Len(strRes) > 0 Then
                        ListView1.Items(i).ForeColor = Color.Black
                    Else
                        ' The row is unticked only when some error text exists; a failure without
                        ' logged text leaves it red and ticked.
                        If Len(txtErr.Text) > 0 Then
                            txtErr.Visible = True
                            Command3.Visible = True
                            ListView1.Items(i).Checked = False
                        End If
                    End If
                Else
                    ' Removal tries the local part under both roots, then the display name under
                    ' both, and stops at the first success.
                    itm = FolderURL & "/" & EmailLocalPart
                    blnres = RemoveItem(itm, SubDir, "SpamMover.reg", False)

                    If blnres = False Then
                        itm = FolderURL1 & "/" & EmailLocalPart
                        blnres = RemoveItem(itm, SubDir, "SpamMover.reg", False)
                    End If

                    If dn <> "" Then
                        If blnres = False Then
                            itm = FolderURL & "/" & dn
                            blnres = RemoveItem(itm, SubDir, "SpamMover.reg", False)
                        End If
                        If blnres = False Then
                            itm = FolderURL1 & "/" & dn
                            blnres = RemoveItem(itm, SubDir, "SpamMover.reg", False)
                        End If
                    End If

                    If blnres = True Then
                        ListView1.Items(i).ForeColor = Color.Black
                    Else
                        ' If every removal failed, a probe of the last URL tried decides the
                        ' outcome. A result of 0 means no item is there, so the row counts as done
                        ' and turns black.
                        j = CheckItemExists(itm, "StoreEvents/GlobalEvents", "SpamMover.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False, cnn1)
                        If j = 0 Then
                            ListView1.Items(i).ForeColor = Color.Black
                        Else
                            If Len(txtErr.Text) > 0 Then
                                txtErr.Visible = True
                                Command3.Visible = True
                            End If
                        End If
                    End If

                End If
            End If
        Next i
        ToolStripProgressBar1.Value = 0
        btnChangeSW.Enabled = False
    End Sub

    ''' <summary>
    ''' Follows the same flow as subRegisterSW for ListView3, but the items go into each mailbox's
    ''' inbox with match scope SHALLOW, and the fallback name is the alias from the third column
    ''' instead of the display name.
    ''' </summary>
    Sub subRegister()
        txtErr.Text = ""
        Dim blnres As Boolean
        Dim strRes As String
        Dim i As Integer
        Dim iCnt As Integer
        Dim j As Integer
        Dim itm As String
        Dim EmailDomain As String
        Dim EmailLocalPart As String
        Dim dn As String

        Const SubDir As String = "inbox"

        iCnt = ListView3.Items.Count - 1
        ToolStripProgressBar1.Minimum = 0
        ToolStripProgressBar1.Maximum = iCnt + 1
        For i = 0 To iCnt
            ToolStripProgressBar1.Value = i + 1

            If ListView3.Items(i).ForeColor = Color.Red Then
                dn = Trim(ListView3.Items(i).SubItems(2).Text)
                itm = Trim(ListView3.Items(i).SubItems(1).Text)
                j = InStrRev(itm, "@")

                EmailLocalPart = itm
                EmailDomain = itm

                If j > 1 Then
                    EmailLocalPart = Mid$(EmailLocalPart, 1, j - 1)
                    EmailDomain = Mid$(EmailDomain, j + 1)
                End If
                If ListView3.Items(i).Checked = True Then

                    strRes = ""
                    If EmailLocalPart <> "" AndAlso strRes = "" Then
                        itm = FolderURL & "/" & EmailLocalPart

                        ' The two branches differ only in logging. Without an alias, the
                        ' FolderURL1 attempt is the final one and logs its error; with an alias,
                        ' logging waits for the alias attempts.
                        If dn = "" Then
                            'since we have just one inbox rule now, it is safe to assume that the first server is mailbox server
                            'however, a dedicated CAS server should be supported too:

                            strRes = CreateRegistrationItem(itm, SubDir, "SpamMover.reg", "onsyncsave" _
                                                  , "SpamMover.SpamMover.SpamMoverCls", "SHALLOW", " WHERE ""DAV:ishidden"" = FALSE", txtPriority.Text, False)
                            If strRes = "" Then
                                itm = FolderURL1 & "/" & EmailLocalPart
                                strRes = CreateRegistrationItem(itm, SubDir, "SpamMover.reg", "onsyncsave" _
                                                  , "SpamMover.SpamMover.SpamMoverCls", "SHALLOW", " WHERE ""DAV:ishidden"" = FALSE", txtPriority.Text, True)
                            End If

                        Else
                            strRes = CreateRegistrationItem(itm, SubDir, "SpamMover.reg", "onsyncsave" _
                                                  , "SpamMover.SpamMover.SpamMoverCls", "SHALLOW", " WHERE ""DAV:ishidden"" = FALSE", txtPriority.Text, False)
                            If strRes = "" Then
                                itm = FolderURL1 & "/" & EmailLocalPart
                                strRes = CreateRegistrationItem(itm, SubDir, "SpamMover.reg", "onsyncsave" _
                                                  , "SpamMover.SpamMover.SpamMoverCls", "SHALLOW", " WHERE ""DAV:ishidden"" = FALSE", txtPriority.Text, False)
                            End If
                        End If
                    End If
                    ' Tries the alias under FolderURL and then FolderURL1; only the FolderURL1
                    ' failure is logged.
                    If dn <> "" AndAlso strRes = "" Then
                        itm = FolderURL & "/" & dn
                        strRes = CreateRegistrationItem(itm, SubDir, "SpamMover.reg", "onsyncsave" _
                                              , "SpamMover.SpamMover.SpamMoverCls", "SHALLOW", " WHERE ""DAV:ishidden"" = FALSE", txtPriority.Text, False)
                        If strRes = "" Then
                            itm = FolderURL1 & "/" & dn
                            strRes = CreateRegistrationItem(itm, SubDir, "SpamMover.reg", "onsyncsave" _
                                                 , "SpamMover.SpamMover.SpamMoverCls", "SHALLOW", " WHERE ""DAV:ishidden"" = FALSE", txtPriority.Text, True)
                        End If
                    End If

                    If Len(strRes) > 0 Then
                        ListView3.Items(i).ForeColor = Color.Black
                    Else
                        If Len(txtErr.Text) > 0 Then
                            txtErr.Visible = True
                            Command3.Visible = True
                            ListView3.Items(i).Checked = False
                        End If
                    End If
                Else
                    ' Removal order matches subRegisterSW: local part under both roots, then alias
                    ' under both, stopping at the first success.
                    itm = FolderURL & "/" & EmailLocalPart
                    blnres = RemoveItem(itm, SubDir, "SpamMover.reg", False)
                    If blnres = False Then
                        itm = FolderURL1 & "/" & EmailLocalPart
                        blnres = RemoveItem(itm, SubDir, "SpamMover.reg", False)
                    End If
                    If dn <> "" AndAlso blnres = False Then
                        itm = FolderURL & "/" & dn
                        blnres = RemoveItem(itm, SubDir, "SpamMover.reg", False)
                        If blnres = False Then
                            itm = FolderURL1 & "/" & dn
                            blnres = RemoveItem(itm, SubDir, "SpamMover.reg", False)
                        End If
                    End If

                    If blnres = True Then
                        ListView3.Items(i).ForeColor = Color.Black
                    Else
                        ' When all removals failed, a probe of the last inbox tried decides; 0
                        ' counts as already removed.
                        j = CheckItemExists(itm, "inbox", "SpamMover.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False, cnn1)
                        If j = 0 Then
                            ListView3.Items(i).ForeColor = Color.Black
                        Else
                            If Len(txtErr.Text) > 0 Then
                                txtErr.Visible = True
                                Command3.Visible = True
                            End If
                        End If
                    End If
                End If
            End If
        Next i
        ToolStripProgressBar1.Value = 0
        btnChange.Enabled = False
    End Sub

    ''' <summary>
    ''' Turns a user click into a pending change. blnInteractive is lowered during the handler
    ''' because setting Checked raises ItemCheck again. While the caption is "Install", ticks are
    ''' refused and an already ticked row is unticked and painted red. Once installed, ticking an
    ''' unticked row is refused with a message, and unticking a ticked row is accepted and painted
    ''' red.
    ''' </summary>
    Private Sub ListView1_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListView1.ItemCheck
        If blnInteractive = True Then
            blnInteractive = False
            Dim itm As Object
            itm = ListView1.Items(e.Index)

            If Not itm Is Nothing Then
                If btnInstall.Text = "Install" Then
                    If itm.Checked = True Then
                        itm.Checked = False
                        itm.ForeColor = Color.Red
                        btnChangeSW.Enabled = True
                    End If
                    ' NewValue overrides the state that WinForms applies after the event, so the
                    ' row ends up unticked whatever was clicked.
                    e.NewValue = CheckState.Unchecked
                Else
                    If Not itm.Checked Then
                        MsgBox("Sorry, per-store registration is disabled in this demo version." & vbCrLf & "See Readme.txt for detailed information.", vbExclamation, Me.Text)
                        e.NewValue = CheckState.Unchecked
                    Else
                        itm.Checked = Not (itm.Checked)
                        itm.ForeColor = Color.Red
                        btnChangeSW.Enabled = True
                    End If
                End If
                blnInteractive = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same pattern as ListView1_ItemCheck, but once installed only bold rows may change.
    ''' A click on a non-bold row is undone, with a message when it tried to tick. On a bold row the
    ''' toggle is kept and the row turns red.
    ''' </summary>
    Private Sub ListView3_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListView3.ItemCheck
        If blnInteractive = True Then
            blnInteractive = False
            Dim itm As Object
            itm = ListView3.Items(e.Index)

            If Not itm Is Nothing Then
                If btnInstall.Text = "Install" Then
                    If itm.Checked = True Then
                        itm.Checked = False
                        itm.ForeColor = Color.Red
                        btnChange.Enabled = True
                    End If
                    e.NewValue = CheckState.Unchecked
                Else
                    If Not itm.Font.Bold Then

                        If Not itm.Checked Then
                            MsgBox("Sorry, only mailboxes shown in bold are enabled in this demo version." & vbCrLf & "See Readme.txt for detailed information.", vbExclamation, Me.Text)
                        End If
                        e.NewValue = CheckState.Unchecked

                    Else
                        itm.Checked = Not (itm.Checked)
                        itm.ForeColor = Color.Red
                        btnChange.Enabled = True
                    End If
                End If
            End If
            blnInteractive = True
        End If
    End Sub

    ''' <summary>
    ''' Writes all pending per-mailbox changes; EndAction then updates the status.
    ''' </summary>
    Private Sub btnChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChange.Click
        StartAction()
        subRegister()
        EndAction()
    End Sub

    Private Sub btnChangeSW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChangeSW.Click
        StartAction()
        subRegisterSW()
        EndAction()
    End Sub

    ''' <summary>
    ''' Switches between Check All and Uncheck All and applies the choice to bold rows only. Every
    ''' row whose state actually changes is painted red and enables the Change button. The caption
    ''' returns to Check All only while the component is installed. blnInteractive is lowered so
    ''' that ItemCheck does not refuse these code-driven changes.
    ''' </summary>
    Private Sub cmdCheckAllSW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCheckAllSW.Click
        blnInteractive = False

        Dim i As Integer, k As Integer
        Dim Ch As Boolean

        If cmdCheckAllSW.Text = "Check All" Then
            Ch = True
            cmdCheckAllSW.Text = "Uncheck All"
        Else
            Ch = False
            If btnInstall.Text = "Uninstall" Then
                cmdCheckAllSW.Text = "Check All"
            End If
        End If

        With ListView1.Items
            k = .Count - 1
            For i = 0 To k
                If .Item(i).Font.Bold = True Then
                    If Ch = True Then
                        If .Item(i).Checked = False Then
                            .Item(i).ForeColor = Color.Red
                            btnChangeSW.Enabled = True
                            .Item(i).Checked = True
                        End If
                    Else
                        If .Item(i).Checked = True Then
                            .Item(i).ForeColor = Color.Red
                            btnChangeSW.Enabled = True
                            .Item(i).Checked = False
                        End If
                    End If
                End If
            Next i
        End With

        blnInteractive = True
    End Sub

    ''' <summary>
    ''' Same toggle as cmdCheckAllSW_Click, applied to ListView3 and its Change button.
    ''' </summary>
    Private Sub cmdCheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCheckAll.Click
        blnInteractive = False
        Dim i As Integer, k As Integer
        Dim Ch As Boolean

        If cmdCheckAll.Text = "Check All" Then
            Ch = True
            cmdCheckAll.Text = "Uncheck All"
        Else
            Ch = False
            If btnInstall.Text = "Uninstall" Then
                cmdCheckAll.Text = "Check All"
            End If
        End If

        With ListView3.Items
            k = .Count - 1
            For i = 0 To k
                If .Item(i).Font.Bold = True Then
                    If Ch = True Then
                        If .Item(i).Checked = False Then
                            .Item(i).ForeColor = Color.Red
                            btnChange.Enabled = True
                            .Item(i).Checked = True
                        End If
                    Else
                        If .Item(i).Checked = True Then
                            .Item(i).ForeColor = Color.Red
                            btnChange.Enabled = True
                            .Item(i).Checked = False
                        End If
                    End If
                End If
            Next i
        End With

        blnInteractive = True
    End Sub


    ''' <summary>
    ''' Fills frmAddEdit.ListView4 with every mail-enabled public folder, group, user or contact in
    ''' the catalog, giving each its address, name, kind label and icon key. Errors are ignored
    ''' throughout, so a failed query leaves the list empty without any message.
    ''' </summary>
    Sub GetADMailEnabledRecipients()
        Dim cmm As Command
        Dim rowCount As Long
        Dim itX As New ListViewItem
        On Error Resume Next
        Dim rs As Recordset
        Dim strSQL As String
        Dim EmailAddress As Object
        Dim PageSize As Long
        Dim PageOffset As Long
        Dim ImageKey As String
        Dim ItemDesc As String
        Dim idx As String

        PageSize = 999
        PageOffset = 0
        rowCount = PageOffset + PageSize

        strSQL = "SELECT name, mail, sAMAccountType, mAPIRecipient, userAccountControl, msExchHideFromAddressLists FROM '" & _
            strSearchRoot & "' WHERE mail='*' AND " & _
            "((objectcategory='publicFolder') OR (objectcategory='group') OR (objectcategory='person' AND (objectclass='user' OR objectclass='contact'))) " & _
            "  ORDER BY cn"

        cmm = CreateObject("ADODB.Command")
        With cmm
            .ActiveConnection = cnn
            .CommandText = strSQL
            .Properties("searchscope").Value = ActiveDs.ADS_SCOPEENUM.ADS_SCOPE_SUBTREE
            .Properties("cache results").Value = True
            .Properties("Chase Referrals").Value = ActiveDs.ADS_CHASE_REFERRALS_ENUM.ADS_CHASE_REFERRALS_ALWAYS
            .Properties("Page Size").Value = 100
            .Properties("Size Limit").Value = 30000
            .Properties("Timeout").Value = 120
        End With

        rs = Nothing

        rs = cmm.Execute

        ToolStripProgressBar1.Value = 0

        If rs.EOF = False Then
            ToolStripProgressBar1.Minimum = 0
            ToolStripProgressBar1.Maximum = rs.RecordCount

            While rs.EOF = False
                ToolStripProgressBar1.Value = ToolStripProgressBar1.Value + 1

                ImageKey = "user"
                ItemDesc = "User"
                idx = rs.Fields("sAMAccountType").Value.ToString() & ""

                If Len(idx) > 0 Then
                    ' The code treats account type 805306368 as a user, 268435456 and 268435457 as
                    ' groups, and any other non-empty type as a contact. Users with bit 2 set in
                    ' userAccountControl get the disabled icon and label.
                    If StrComp(idx, "805306368", CompareMethod.Text) = 0 Then
                        ImageKey = "user"
                        'check if user is disabled
                        If (CLng(rs.Fields("userAccountControl").Value & "") And 2) <> 0 Then
                            ImageKey = "userdisabled"
                            ItemDesc = "User (disabled)"
                        End If
                    ElseIf StrComp(idx, "268435456", CompareMethod.Text) = 0 Then
                        ImageKey = "group"
                        ItemDesc = "Group"
                    ElseIf StrComp(idx, "268435457", CompareMethod.Text) = 0 Then
                        ImageKey = "group"
                        ItemDesc = "Group"
                    Else
                        ImageKey = "contact"
                        ItemDesc = "Contact"
                    End If
                Else
                    ' With no account type, a null mAPIRecipient marks the row as a public folder;
                    ' any other value makes it a contact.
                    If IsDBNull(rs.Fields("mAPIRecipient").Value) Then
                        ImageKey = "pf"
                        ItemDesc = "Public Folder"
                    Else
                        ImageKey = "contact"
                        ItemDesc = "Contact"
                    End If
                End If

                EmailAddress = rs.Fields("mail").Value.ToString() & ""

                itX = frmAddEdit.ListView4.Items.Add(EmailAddress)

                If itX Is Nothing = False Then
                    itX.ImageKey = ImageKey
                    itX.SubItems.Add(Trim(rs.Fields("name").Value.ToString()))
                    itX.SubItems.Add(ItemDesc)
                    itX = Nothing
                End If

                rs.MoveNext()

            End While


            ' Sorting and the progress reset run only when rows came back; an empty result leaves
            ' the list unsorted.
            lvwColumnSorter4.SortColumn = 0
            lvwColumnSorter4.Order = SortOrder.Descending
            HandleColumnClick(0, lvwColumnSorter4, frmAddEdit.ListView4)

            ToolStripProgressBar1.Value = 0

        End If

        rs.Close()

        rs = Nothing
        cmm = Nothing

    End Sub

    ''' <summary>
    ''' Reloads only the rule list from the settings; the mailbox lists are not refreshed.
    ''' </summary>
    Private Sub cmdRefreshRules_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefreshRules.Click
        StartAction()
        RestoreSettings(ListView2)
        EndAction()
    End Sub

    ''' <summary>
    ''' Picks the pickup folder into the text box without saving it, unlike btnPickUpChange_Click,
    ''' which writes the choice to the INI file.
    ''' </summary>
    Private Sub btnReplyFolderSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With FolderBrowserDialog1
            .RootFolder = Environment.SpecialFolder.MyComputer
            .SelectedPath = txtPickup.Text
            .Description = "Select Exchange Server Replay directory"
            If .ShowDialog = DialogResult.OK Then
                txtPickup.Text = .SelectedPath
            End If

        End With
    End Sub

    ''' <summary>
    ''' After SaveSettings and RestoreSettings run, the name is shown in black and both buttons are
    ''' disabled, so the edit no longer shows as pending.
    ''' </summary>
    Private Sub btnClusterNameChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClusterNameChange.Click
        SaveSettings(ListView2)
        RestoreSettings(ListView2)
        txtClusterName.ForeColor = Color.Black
        btnClusterNameChange.Enabled = False
        btnClusterNameReset.Enabled = btnClusterNameChange.Enabled
    End Sub

    ''' <summary>
    ''' Drops the edit by reloading the stored settings. Nothing happens while blnRealClick is
    ''' lowered.
    ''' </summary>
    Private Sub btnClusterNameReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClusterNameReset.Click
        If blnRealClick Then
            RestoreSettings(ListView2)
            txtClusterName.ForeColor = Color.Black
            btnClusterNameChange.Enabled = False
            btnClusterNameReset.Enabled = btnClusterNameChange.Enabled
        End If
    End Sub

    ''' <summary>
    ''' Compares the box with sPrevtxtClusterName, ignoring case. A difference enables Change and
    ''' Reset and paints the text red; matching text turns it black again. Ignored while
    ''' blnRealClick is False, so text set by code is not marked as an edit.
    ''' </summary>
    Private Sub txtClusterName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClusterName.TextChanged
        If blnRealClick Then
            btnClusterNameChange.Enabled = StrComp(txtClusterName.Text, sPrevtxtClusterName, CompareMethod.Text) <> 0
            btnClusterNameReset.Enabled = btnClusterNameChange.Enabled
            If btnClusterNameChange.Enabled Then
                txtClusterName.ForeColor = Color.Red
            Else
                txtClusterName.ForeColor = Color.Black
            End If
        End If
    End Sub

End Class
