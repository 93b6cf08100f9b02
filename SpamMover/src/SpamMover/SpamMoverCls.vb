' Implements an Exchange store synchronous event sink, as a COM+ serviced component, that applies
' numbered rules to items saved under a folder whose name contains "test". OnSyncSave works out
' the item's folders from the event record's ParentURL and reloads the rules through
' RestoreSettings into four parallel tab-split arrays. It then tests each rule's key against the
' item's subject, its IMFSCL property or its header text, using CheckHeaders or
' Parser.blnFuncParser. On the first match it deletes the item, moves it into a folder prepared by
' CorrectSpamFolderName and CreateFolder, or writes it as an .eml file with x-sender and
' x-receiver lines into a pickup directory. The current rule lives in public fields that each loop
' pass overwrites, and CreateFolder leaves the target URL in strSpamFolderUrl for the move to
' read.
Imports System.IO

Namespace SpamMover
''' <summary>
''' All methods share the rule state in the public fields below, so OnSyncSave calls RestoreSettings
''' before it reads any array.
''' </summary>
Public Class SpamMoverCls
    Inherits System.EnterpriseServices.ServicedComponent
    Implements Interop.exoledb.IExStoreSyncEvents

    Public strEmailDomain As String
    ''' <summary>
    ''' CreateFolder sets this URL, and the Move To action reads it to build the destination item
    ''' URL.
    ''' </summary>
    Public strSpamFolderUrl As String
    Public strSpamFolderName As String
    ''' <summary>
    ''' Index n of strSpamFolderNameArr, strSpamKeyArr, strSpamValArr and strActionArr together
    ''' describes one rule: its Target, condition header, condition value and action.
    ''' </summary>
    Public strSpamFolderNameArr() As String
    Public strSpamKey As String
    Public strSpamKeyArr() As String
    Public strSpamVal As String
    Public strSpamValArr() As String
    ''' <summary>
    ''' Highest index the rule loops visit, capped at the key array's upper bound so indexing the
    ''' key array stays in range.
    ''' </summary>
    Public intUbound As Integer
    Public strAction As String
    Public strActionArr() As String
    ''' <summary>
    ''' Pickup directory for forwarded items, read by RestoreSettings; when it is empty, Forward To
    ''' rules are skipped.
    ''' </summary>
    Public sPickupDir As String
    Public Const strAppName = "SpamMover"
    ''' <summary>
    ''' Inside OnSyncSave a local variable with the same name hides this field, and that local is
    ''' what gets passed to the matching helpers.
    ''' </summary>
    Public sr As StreamWriter

    ''' <summary>
    ''' COM+ passes the construct string here. Its first line, up to a CR, holds folder names, with
    ''' backslashes turned into slashes; the second line holds criteria; both are tab-separated
    ''' lists. For example, "Spam\Junk" &amp; vbCr &amp; "subject:[SPAM]" gives folder "Spam/Junk",
    ''' key "subject" and value "[SPAM]". strActionArr is not filled here.
    ''' </summary>
    Protected Overloads Overrides Sub Construct(ByVal constructString As String)
        ' From here on, a failing statement is skipped silently and the following lines still run.
        On Error Resume Next

        Dim strTemp As String
        Dim intENum As Integer
        Dim n As Integer

        strTemp = ""
        strTemp = constructString

        strSpamKey = strTemp    'Used as backup of original value to change if required

        'sub folder name
        strSpamFolderName = "Spam"
        strSpamVal = ""
        ' A CR at position 1 fails the > 1 test, so the default "Spam" is kept and the whole
        ' string stays as the criteria.
        intENum = InStr(strSpamKey, vbCr)
        If intENum > 1 Then
            strSpamFolderName = Replace(Trim$(Left$(strTemp, intENum - 1)), "\", "/")
            strSpamKey = Trim$(Mid$(strTemp, intENum + 1))
        End If
        'Spam Criteria
        intENum = InStr(strSpamKey, vbCr)
        ' Only the text before the second CR is kept as criteria; anything after it is dropped.
        If intENum > 1 Then
            strSpamKey = Trim$(Left$(strSpamKey, intENum - 1))
        End If

        'Create array
        strSpamFolderNameArr = Split(strSpamFolderName, vbTab)
        intUbound = UBound(strSpamFolderNameArr)

        strSpamKeyArr = Split(strSpamKey, vbTab)
        ' The value array starts as a copy of the key entries; the loop below overwrites each
        ' element up to intUbound with its value part.
        strSpamValArr = Split(strSpamKey, vbTab)

        'Make sure array spans across the shorter array
        If intUbound > UBound(strSpamKeyArr) Then
            intUbound = UBound(strSpamKeyArr)
        End If

        'Split spamkey in to key and val
        For n = LBound(strSpamKeyArr) To intUbound
            ' A colon at position 1 also counts as "no value", so that entry keeps its whole text
            ' as the key and gets an empty value.
            intENum = InStr(1, strSpamKeyArr(n), ":", CompareMethod.Text)
            If intENum > 1 Then
                strSpamValArr(n) = Trim$(Mid(strSpamKeyArr(n), intENum + 1))
                strSpamKeyArr(n) = Trim$(Left(strSpamKeyArr(n), intENum - 1))
            Else
                strSpamValArr(n) = ""
            End If
        Next

    End Sub

    ''' <summary>
    ''' Handles each synchronous save through two flag-gated passes. The block for bit 16777216 runs
    ''' delete and move rules and then exits. The block for bit 33554432 runs forward rules. In each
    ''' pass, the first rule whose condition matches ends the loop.
    ''' </summary>
    Public Sub OnSyncSave(ByVal pEventInfo As Interop.exoledb.IExStoreEventInfo, ByVal bstrURLItem As String, ByVal lFlags As Integer) Implements Interop.exoledb.IExStoreSyncEvents.OnSyncSave
        Dim intENum As Integer
        Dim blnChecks, blnForward As Boolean
        Dim msg As Interop.CDOEX.Message
        Dim ds As Interop.CDOEX.IDataSource
        Dim strDestUrl As String
        Dim stm As Interop.msado28.Stream
        Dim ev As Interop.exoledb.IExStoreDispEventInfo
        Dim Re As Interop.adodb.Record
        Dim EvRec As Interop.adodb.Record
        Dim nex As Integer

        Dim strTempSourceFolder, strFinalSourceFolder As String

        Dim sPickupFName, sPartialDir As String
        Dim sr As StreamWriter
        sr = Nothing

        ' These objects are created before On Error Resume Next, so an error in creating them is
        ' not suppressed.
        msg = New Interop.CDOEX.Message
        stm = New Interop.msado28.Stream
        Re = New Interop.adodb.Record

        ' Because errors are skipped from here on, a failed Fields read leaves a variable at its
        ' earlier value. That is why each one is set to "" just before it is read.
        On Error Resume Next

        ' Example of the path derivation: ParentURL "file:a/b/c" gives strMailboxPath "a\b\",
        ' strTempSourceFolder "file:a/b", strFinalSourceFolder "file:a/" and sPartialDir "b".
        ev = pEventInfo
        EvRec = ev.EventRecord

        Dim strMailboxPath As String
        strMailboxPath = Replace(EvRec.ParentURL, "/", "\")
        strMailboxPath = Replace(strMailboxPath, "file:", "")

        ' If the path has no backslash, all three folder strings stay "" and the Len(sPartialDir)
        ' tests below skip every rule.
        intENum = InStrRev(strMailboxPath, "\")

        sPartialDir = ""
        strFinalSourceFolder = ""
        strTempSourceFolder = ""

        If intENum > 0 Then
            ' The trailing backslash is kept, so the Move To URL built from strMailboxPath can
            ' append a folder name directly.
            strMailboxPath = Left(strMailboxPath, intENum)

            strTempSourceFolder = "file:" & Replace(Left(strMailboxPath, intENum - 1), "\", "/")

            'final source folder
            intENum = InStrRev(strTempSourceFolder, "/")
            strFinalSourceFolder = Left(strTempSourceFolder, intENum)

            ' Appending "" makes sure sPartialDir is a string and not Nothing when it reaches Len.
            sPartialDir = Trim$(Mid(strTempSourceFolder, intENum + 1)) & ""
        End If

        ' Only items whose flags have bit 16777216 and bit 8 set and bit 2 clear are processed
        ' here. Exit Sub below means the second block runs only when bit 16777216 is clear.
        If (lFlags And 16777216) > 0 Then
            If (lFlags And 8) > 0 Then
                If (lFlags And 2) = 0 Then

                    With EvRec

                        If Len(sPartialDir) > 0 Then
                            ' The folder name test is case-insensitive, so "Test" or "mytests"
                            ' also qualify.
                            If InStr(1, sPartialDir, "test", CompareMethod.Text) > 0 Then

                                ' The rules are reloaded from the ini file on every qualifying
                                ' save, so edits to the file take effect on the next item.
                                RestoreSettings()

                                ' With two rules, RestoreSettings builds "a" & vbTab & "b" &
                                ' vbTab, which splits into three elements. intUbound is 2, and
                                ' index 2 holds empty strings that the Target test below skips.
                                For nex = LBound(strSpamKeyArr) To intUbound
                                    strSpamFolderName = strSpamFolderNameArr(nex)
                                    strSpamKey = strSpamKeyArr(nex)
                                    strSpamVal = strSpamValArr(nex)
                                    strAction = strActionArr(nex)

                                    ' A rule with an empty Target is skipped whatever its action,
                                    ' Delete included.
                                    If strSpamFolderName <> "" Then

                                        ' CreateFolder overwrites strSpamFolderUrl with
                                        ' strTempSourceFolder plus the folder segments. With
                                        ' "file:a/b" and "Spam/Junk" the move uses
                                        ' "file:a/b/Spam/Junk". This runs for every Move To rule
                                        ' before its condition is tested.
                                        If StrComp(strAction, "Move To", CompareMethod.Text) = 0 Then
                                            'does spam folder exist, otherwise create
                                            CorrectSpamFolderName(strTempSourceFolder)
                                            strSpamFolderUrl = "file:" & Replace(strMailboxPath, "\", "/") & strSpamFolderName
                                            CreateFolder(strTempSourceFolder, strSpamFolderName, "urn:content-classes:mailfolder", False)
                                        End If

                                        ' Reset for each rule, so an empty key or a failed
                                        ' property read leaves the rule unmatched.
                                        blnChecks = False

                                        'Test for Keys and criteria

                                        If strSpamKey <> "" Then

                                            ' Subject rule: it matches when the subject starts
                                            ' with the value, ignoring case; otherwise
                                            ' Parser.blnFuncParser decides. An empty value matches
                                            ' any non-empty subject, and an empty subject never
                                            ' matches. For example, value "[SPAM]" against subject
                                            ' "[spam] offer" gives InStr = 1, which is a match.
                                            If StrComp(strSpamKey, "subject", CompareMethod.Text) = 0 Then
                                                Dim subj As String
                                                subj = ""
                                                subj = Trim$(.Fields("http://schemas.microsoft.com/mapi/proptag/0x0037001E").Value.ToString)
                                                If Len(subj) > 0 Then
                                                    If Len(strSpamVal) > 0 Then
                                                        If InStr(1, subj, strSpamVal, CompareMethod.Text) = 1 Then
                                                            blnChecks = True
                                                        Else
                                                            blnChecks = Parser.blnFuncParser(subj, strSpamVal, sr)
                                                        End If
                                                    Else
                                                        blnChecks = True
                                                    End If
                                                End If

                                            ElseIf StrComp(strSpamKey, "IMFSCL", CompareMethod.Text) = 0 Then
                                                Dim imfscl As String
                                                imfscl = ""
                                                imfscl = Trim$(.Fields("http://schemas.microsoft.com/mapi/proptag/0x40760003").Value.ToString)
                                                If Len(imfscl) > 0 Then
                                                    If Len(strSpamVal) > 0 Then
                                                        If InStr(1, imfscl, strSpamVal, CompareMethod.Text) = 1 Then
                                                            blnChecks = True
                                                        Else
                                                            blnChecks = Parser.blnFuncParser(imfscl, strSpamVal, sr)
                                                        End If
                                                    Else
                                                        blnChecks = True
                                                    End If
                                                End If

                                            Else

                                                ' Any other key is looked up in the item's header
                                                ' text, which is made of CRLF-separated "Name:
                                                ' value" lines.
                                                Dim sHead As String
                                                sHead = ""

                                                sHead = .Fields("http://schemas.microsoft.com/mapi/proptag/0x007D001E").Value.ToString
                                                If Len(sHead) > 0 Then
                                                    ' When the value holds the literal tokens "vbCrLf"
                                                    ' or "vbTab", they become real characters, and "Key:
                                                    ' value" is searched anywhere in the headers. For
                                                    ' example, "YESvbTabx" becomes "YES" & vbTab & "x".
                                                    ' Otherwise CheckHeaders tests the first header line
                                                    ' with that name. Changing strSpamVal here does not
                                                    ' affect the next rule, because the loop reloads it
                                                    ' from the array.
                                                    If InStr(1, strSpamVal, "vbCrLf", CompareMethod.Text) > 0 Or InStr(1, strSpamVal, "vbTab", CompareMethod.Text) > 0 Then

                                                        strSpamVal = Replace(strSpamVal, "vbCRLF", vbCrLf, , , CompareMethod.Text)
                                                        strSpamVal = Replace(strSpamVal, "vbTAB", vbTab, , , CompareMethod.Text)

                                                        If InStr(1, sHead, strSpamKey & ": " & strSpamVal, CompareMethod.Text) > 0 Then
                                                            blnChecks = True
                                                        End If
                                                    Else
                                                        blnChecks = CheckHeaders(sHead, sr)
                                                    End If
                                                End If

                                            End If

                                        End If

                                        ' Only the first matching rule acts. Forward To just stops
                                        ' the loop in this pass; forwarding is done in the second
                                        ' block.
                                        If blnChecks Then
                                            If StrComp(strAction, "Delete", CompareMethod.Text) = 0 Then
                                                .DeleteRecord()

                                                Exit For
                                            ElseIf StrComp(strAction, "Forward To", CompareMethod.Text) = 0 Then

                                                Exit For

                                            ElseIf StrComp(strAction, "Move To", CompareMethod.Text) = 0 Then

                                                ' A new GUID file name keeps moved items from
                                                ' colliding in the target folder, and
                                                ' adMoveOverWrite replaces any item already at that
                                                ' URL.
                                                strDestUrl = strSpamFolderUrl & "/" & GetGUID() & ".eml"

                                                .MoveRecord(bstrURLItem, strDestUrl, , , Interop.adodb.MoveRecordOptionsEnum.adMoveOverWrite)

                                                Exit For
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End With

                End If
            End If
            Exit Sub
        End If

        ' Reached only when bit 16777216 is clear. Like the first block, it needs bit 8 set and
        ' bit 2 clear.
        If (lFlags And 33554432) > 0 Then
            If (lFlags And 8) > 0 Then
                If (lFlags And 2) = 0 Then

                    With EvRec

                        If Len(sPartialDir) > 0 Then
                            If InStr(1, sPartialDir, "test", CompareMethod.Text) > 0 Then

                                RestoreSettings()

                                For nex = LBound(strSpamKeyArr) To intUbound
                                    ' Unlike the first block, this pass trims the Target and
                                    ' action before comparing them.
                                    strSpamFolderName = Trim(strSpamFolderNameArr(nex))
                                    strAction = Trim(strActionArr(nex))
                                    If strSpamFolderName <> "" Then
                                        ' Only Forward To rules are considered here. Their Target
                                        ' must pass ContainsSMTPAddress and may be in "Name
                                        ' <address>" form.
                                        If StrComp(strAction, "Forward To", CompareMethod.Text) = 0 Then
                                            'Valid smtp address
                                            If ContainsSMTPAddress(strSpamFolderName) Then
                                                'pickup folder

                                                If Len(sPickupDir) > 0 Then

                                                    blnChecks = False

                                                    ' Key and value are trimmed here. Matching then
                                                    ' follows the same three cases as the first block.
                                                    strSpamKey = Trim(strSpamKeyArr(nex))
                                                    strSpamVal = Trim(strSpamValArr(nex))

                                                    'Test for Keys and criteria

                                                    If strSpamKey <> "" Then

                                                        If StrComp(strSpamKey, "subject", CompareMethod.Text) = 0 Then

                                                            Dim subj As String
                                                            subj = ""
                                                            subj = Trim$(.Fields("http://schemas.microsoft.com/mapi/proptag/0x0037001E").Value.ToString)
                                                            If Len(subj) > 0 Then

                                                                If Len(strSpamVal) > 0 Then
                                                                    If InStr(1, subj, strSpamVal, CompareMethod.Text) = 1 Then
                                                                        blnChecks = True
                                                                    Else
                                                                        blnChecks = Parser.blnFuncParser(subj, strSpamVal, sr)
                                                                    End If
                                                                Else
                                                                    blnChecks = True
                                                                End If
                                                            End If

                                                        ElseIf StrComp(strSpamKey, "IMFSCL", CompareMethod.Text) = 0 Then

                                                            Dim imfscl As String
                                                            imfscl = ""
                                                            imfscl = Trim$(.Fields("http://schemas.microsoft.com/mapi/proptag/0x40760003").Value.ToString)
                                                            If Len(imfscl) > 0 Then

                                                                If Len(strSpamVal) > 0 Then
                                                                    If InStr(1, imfscl, strSpamVal, CompareMethod.Text) = 1 Then
                                                                        blnChecks = True
                                                                    Else
                                                                        blnChecks = Parser.blnFuncParser(imfscl, strSpamVal, sr)
                                                                    End If
                                                                Else
                                                                    blnChecks = True
                                                                End If
                                                            End If

                                                        Else

                                                            Dim sHead As String
                                                            sHead = ""

                                                            sHead = .Fields("http://schemas.microsoft.com/mapi/proptag/0x007D001E").Value.ToString
                                                            If Len(sHead) > 0 Then
                                                                If InStr(1, strSpamVal, "vbCrLf", CompareMethod.Text) > 0 Or InStr(1, strSpamVal, "vbTab", CompareMethod.Text) > 0 Then

                                                                    strSpamVal = Replace(strSpamVal, "vbCRLF", vbCrLf, , , CompareMethod.Text)
                                                                    strSpamVal = Replace(strSpamVal, "vbTAB", vbTab, , , CompareMethod.Text)

                                                                    If InStr(1, sHead, strSpamKey & ": " & strSpamVal, CompareMethod.Text) > 0 Then
                                                                        blnChecks = True
                                                                    End If
                                                                Else
                                                                    blnChecks = CheckHeaders(sHead, sr)
                                                                End If

                                                            End If

                                                        End If

                                                    End If

                                                    ' A matching rule needs a sender address. Without
                                                    ' one the loop ends with no forward (the Else branch
                                                    ' below).
                                                    If blnChecks Then

                                                        Dim sFrom As String

                                                        sFrom = ""

                                                        sFrom = Trim$(.Fields("urn:schemas:httpmail:fromemail").Value.ToString)

                                                        If Len(sFrom) > 0 Then
                                                            'close it first.. dont need to worry with ExOLEDB.Datasourece
                                                            'as events occur at folder level not a file item
                                                            .Close()
                                                            ' The item record is closed first, so Re can read
                                                            ' the source folder's permanent URL.
                                                            Re.Open(strTempSourceFolder, , Interop.adodb.ConnectModeEnum.adModeRead)

                                                            Dim sSourcePUF As String

                                                            sSourcePUF = ""

                                                            sSourcePUF = Trim$(Re.Fields("http://schemas.microsoft.com/exchange/permanenturl").Value.ToString)

                                                            Re.Close()
                                                            'now that we have source pr puf
                                                            'stripe it down
                                                            intENum = InStrRev(sSourcePUF, "/-FlatUrlSpace-/", , vbTextCompare)
                                                            If intENum > 0 Then
                                                                sSourcePUF = Mid(sSourcePUF, intENum + 16)
                                                            End If

                                                            blnForward = True

                                                            ' The destination is a folder named after the bare
                                                            ' address, placed in strFinalSourceFolder next to
                                                            ' the source folder.
                                                            strDestUrl = strFinalSourceFolder & GetSMTPAddress(strSpamFolderName)

                                                            Re.Open(strDestUrl, , Interop.adodb.ConnectModeEnum.adModeRead)
                                                            Dim sDestPUF As String
                                                            sDestPUF = ""
                                                            sDestPUF = Trim$(Re.Fields("http://schemas.microsoft.com/exchange/permanenturl").Value.ToString)
                                                            Re.Close()
                                                            ' Re is released here and not used again in this
                                                            ' call.
                                                            Re = Nothing
                                                            intENum = InStrRev(sDestPUF, "/-FlatUrlSpace-/", , vbTextCompare)
                                                            If intENum > 0 Then
                                                                sDestPUF = Mid(sDestPUF, intENum + 16)
                                                            End If

                                                            ' Forward only when the destination folder's
                                                            ' permanent URL equals the source folder's. If the
                                                            ' destination has no permanent URL, blnForward stays
                                                            ' True and the forward goes ahead.
                                                            If Len(sDestPUF) > 0 Then
                                                                blnForward = StrComp(sDestPUF, sSourcePUF, CompareMethod.Text) = 0
                                                            End If

                                                            If blnForward = True Then

                                                                ' Clearing first means the Err.Number checks below
                                                                ' report only failures from this Open and the steps
                                                                ' after it.
                                                                Err.Clear()
                                                                'will fail if item already open
                                                                'get stream object from the selected item
                                                                .Open(bstrURLItem, Mode:=Interop.adodb.ConnectModeEnum.adModeReadWrite)
                                                                If Err.Number = 0 Then
                                                                    ' The CDO message is opened on the same item URL, so
                                                                    ' its stream holds the full message text.
                                                                    ds = msg.DataSource
                                                                    ds.Open(bstrURLItem)

                                                                    If Err.Number = 0 Then
                                                                        'save current message stream
                                                                        stm = msg.GetStream

                                                                        ' Each line is put in front of the text, so the
                                                                        ' result starts with x-receiver, then x-sender, then
                                                                        ' the original text. Writing from position 0 with
                                                                        ' longer text covers all the old content.
                                                                        Dim sHeaderStr As String
                                                                        sHeaderStr = stm.ReadText
                                                                        sHeaderStr = "x-sender: " & sFrom & vbCrLf & sHeaderStr
                                                                        sHeaderStr = "x-receiver: " & strSpamFolderName & vbCrLf & sHeaderStr
                                                                        stm.Position = 0
                                                                        stm.WriteText(sHeaderStr)

                                                                        Randomize()
                                                                        ' The pickup file name is day, month, year, hour and
                                                                        ' minute joined without padding or separators, then
                                                                        ' a random integer from 1 to 20000000000, with
                                                                        ' ".eml" at the end.
                                                                        sPickupFName = CStr(Int(20000000000.0 * Rnd() + 1))
                                                                        sPickupFName = sPickupDir & "\" & Day(Now()) & Month(Now()) & Year(Now()) & Hour(Now()) & Minute(Now()) & sPickupFName & ".eml"

                                                                        stm.SaveToFile(sPickupFName)
                                                                        stm = Nothing

                                                                        ' The item is deleted only if no error occurred
                                                                        ' since Err.Clear, so a failed save to the pickup
                                                                        ' file leaves the item in place.
                                                                        If Err.Number = 0 Then .DeleteRecord()

                                                                    End If
                                                                End If

                                                            End If

                                                            ' The loop ends after the first matching Forward To
                                                            ' rule, whether or not the permanent URL test
                                                            ' allowed the forward.
                                                            Exit For
                                                        Else
                                                            Exit For
                                                        End If

                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End With

                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Required by IExStoreSyncEvents; deletions are not acted on.
    ''' </summary>
    Public Sub OnSyncDelete(ByVal pEventInfo As Interop.exoledb.IExStoreEventInfo, ByVal bstrURLItem As String, ByVal lFlags As Integer) Implements Interop.exoledb.IExStoreSyncEvents.OnSyncDelete

    End Sub

    ''' <summary>
    ''' Splits the header text on CRLF and finds the first line whose name, before its first colon,
    ''' equals strSpamKey ignoring case. It then applies the same start-of-value test, parser
    ''' fallback and empty-value rule as the subject check. For example, "X-Spam-Flag: YES" with key
    ''' "x-spam-flag" and value "yes" returns True.
    ''' </summary>
    Private Function CheckHeaders(ByVal sHeaders As String, Optional ByRef sr As StreamWriter = Nothing) As Boolean
        On Error Resume Next
        Dim nLTag As Integer
        Dim sTemp As String

        CheckHeaders = False

        If Len(sHeaders) > 0 Then

            Dim sArr() As String
            Dim sItem As String
            sArr = Split(sHeaders, vbCrLf)

            If IsArray(sArr) Then
                For Each sItem In sArr
                    If Trim$(sItem) <> "" Then
                        nLTag = InStr(sItem, ":")
                        If nLTag > 0 Then
                            If StrComp(Trim$(Left$(sItem, nLTag - 1)), strSpamKey, CompareMethod.Text) = 0 Then
                                Dim sVal As String
                                sVal = Trim$(Mid(sItem, nLTag + 1))
                                If Len(sVal) > 0 Then
                                    If Len(strSpamVal) > 0 Then
                                        If InStr(1, sVal, strSpamVal, CompareMethod.Text) = 1 Then
                                            CheckHeaders = True
                                        Else
                                            CheckHeaders = Parser.blnFuncParser(sVal, strSpamVal, sr)
                                        End If
                                    Else
                                        CheckHeaders = True
                                    End If
                                End If

                                ' The search stops at the first line with a matching name, even if
                                ' its value failed, so later headers with the same name are never
                                ' tested.
                                Exit For
                            End If
                        End If
                    End If
                Next

            End If

        End If

    End Function
    ''' <summary>
    ''' Opens an ExOLEDB connection on sURL, then creates one nested mail folder for each
    ''' "/"-separated segment of sName, skipping blank segments. Each new folder gets the given
    ''' class and address-book flag. strSpamFolderUrl ends as sURL plus the joined segments, or as
    ''' sURL alone when every segment is blank.
    ''' </summary>
    Public Sub CreateFolder(ByVal sURL As String, ByVal sName As String, ByVal sContentClass As String, ByVal PublishInAB As Boolean)
        Dim Re As Interop.adodb.Record
        Dim nf As Integer

        Dim sArr() As String
        Dim sNewUrl As String

        Dim aCon As Interop.adodb.Connection

        Re = New Interop.adodb.Record
        aCon = New Interop.adodb.Connection

        On Error Resume Next

        sArr = Split(sName, "/")

        aCon.Provider = "ExOLEDB.DataSource"
        aCon.Open(sURL)

        'Url is base url
        sNewUrl = sURL
        For nf = LBound(sArr) To UBound(sArr)
            If Trim$(sArr(nf)) <> "" Then
                sNewUrl = sNewUrl & "/" & Trim$(sArr(nf))
                ' If Open fails, for example because the folder already exists, the property
                ' writes fail too and are skipped, and the loop still goes on to the next segment.
                Re.Open(sNewUrl, aCon, Interop.adodb.ConnectModeEnum.adModeReadWrite, Interop.adodb.RecordCreateOptionsEnum.adCreateCollection)
                Re.Fields("http://schemas.microsoft.com/mapi/proptag/x3fe6000b").Value = PublishInAB 'publish in abook, Boolean
                Re.Fields("http://schemas.microsoft.com/exchange/outlook/outlookfolderclass").Value = "IPF.Note" 'IPF.Note (for e-mail folders)
                Re.Fields("DAV:contentclass").Value = sContentClass 'urn:content-classes:mailfolder
                ' Update commits the three field values before the record is closed and reused for
                ' the next segment.
                Re.Fields.Update()
                Re.Close()
            End If
        Next

        ' Set even when creation failed, because errors are skipped; the Move To action relies on
        ' this value.
        strSpamFolderUrl = sNewUrl

        On Error Resume Next
        Re = Nothing
        aCon.Close()
        aCon = Nothing
    End Sub
    ''' <summary>
    ''' When the first segment of strSpamFolderName is "inbox" in any case, it is replaced with the
    ''' last segment of the folder record's urn:schemas:httpmail:inbox URL. For example,
    ''' "Inbox/Spam" with inbox URL "file:a/b/MyInbox" becomes "MyInbox/Spam".
    ''' </summary>
    Public Sub CorrectSpamFolderName(ByVal sURL As String)
        Dim Re As Interop.adodb.Record
        Dim aCon As Interop.adodb.Connection
        Dim nf As Integer
        Dim strRest, strTemp As String
        Re = New Interop.adodb.Record
        aCon = New Interop.adodb.Connection

        strRest = strSpamFolderName
        strTemp = ""

        On Error Resume Next

        aCon.Provider = "ExOLEDB.DataSource"
        aCon.Open(sURL)

        nf = InStr(strRest, "/")
        If nf > 0 Then
            strTemp = Left(strRest, nf - 1)
            ' Mid keeps the leading slash, so joining strTemp and strRest rebuilds the path.
            strRest = Mid(strRest, nf)
        Else
            strTemp = strRest
            strRest = ""
        End If

        If StrComp(strTemp, "inbox", CompareMethod.Text) = 0 Then
            Re.Open(sURL, aCon, Interop.adodb.ConnectModeEnum.adModeRead)
            ' If the record has no fields, the first segment is kept as written.
            If Re.Fields.Count > 0 Then
                sURL = Re.Fields("urn:schemas:httpmail:inbox").Value.ToString
                nf = InStrRev(sURL, "/")
                If nf > 0 Then
                    strTemp = Mid(sURL, nf + 1)
                End If
            End If
            Re.Close()
        End If

        ' Written back to the field, which OnSyncSave then passes on to CreateFolder.
        strSpamFolderName = strTemp & strRest

        Re = Nothing
        aCon.Close()
        aCon = Nothing

    End Sub
    ''' <summary>
    ''' Returns a new GUID string, used as a unique file name for moved items.
    ''' </summary>
    Private Function GetGUID() As String
        GetGUID = System.Guid.NewGuid.ToString
    End Function
    ''' <summary>
    ''' Reads the rules from section "SpamMover RuleSet1" of SpamMover.ini in ThisApp.AppPath
    ''' through ProfileGetItem. Rule n uses keys ConditionHeader n, ConditionValue n, Action n and
    ''' Target n. The four lists are rebuilt as tab-terminated strings, split into the shared
    ''' arrays, and followed by the pickup path.
    ''' </summary>
    Private Sub RestoreSettings()
        Dim strSectionName As String, strKeyName As String, strVal1 As String, strVal2 As String, strVal3 As String, strVal4 As String
        Dim nf As Integer

        sIniFile = ThisApp.AppPath & "\" & strAppName & ".ini"

        strSectionName = "SpamMover RuleSet1"

        strSpamFolderName = ""
        strSpamKey = ""
        strSpamVal = ""
        strAction = ""

        ' Numbering starts at 1 and must have no gaps, because reading stops at the first number
        ' with no keys.
        For nf = 1 To 32767
            strKeyName = "ConditionHeader" & nf
            strVal1 = ProfileGetItem(strSectionName, strKeyName, "", sIniFile)

            strKeyName = "ConditionValue" & nf
            strVal2 = ProfileGetItem(strSectionName, strKeyName, "", sIniFile)

            strKeyName = "Action" & nf
            strVal3 = ProfileGetItem(strSectionName, strKeyName, "", sIniFile)

            strKeyName = "Target" & nf
            strVal4 = ProfileGetItem(strSectionName, strKeyName, "", sIniFile)

            ' A rule missing only some of its keys is still kept, with "" in the missing places.
            If Len(strVal1) < 1 And Len(strVal2) < 1 And Len(strVal3) < 1 And Len(strVal4) < 1 Then
                Exit For
            End If

            ' Each rule adds exactly one entry to all four strings, so the arrays split to equal
            ' lengths. A value must not contain a tab, or it would split into two entries.
            strSpamKey = strSpamKey & strVal1 & vbTab
            strSpamVal = strSpamVal & strVal2 & vbTab
            strAction = strAction & strVal3 & vbTab
            strSpamFolderName = strSpamFolderName & strVal4 & vbTab
        Next

        'Now split to make array
        strSpamFolderNameArr = Split(strSpamFolderName, vbTab)
        ' The trailing tab adds an empty final element, so UBound equals the rule count.
        intUbound = UBound(strSpamFolderNameArr)

        strSpamKeyArr = Split(strSpamKey, vbTab)
        strSpamValArr = Split(strSpamVal, vbTab)
        strActionArr = Split(strAction, vbTab)

        'Make sure array spans across the shorter array
        If intUbound > UBound(strSpamKeyArr) Then
            intUbound = UBound(strSpamKeyArr)
        End If

        strSectionName = "SpamMover PickupDir"
        strKeyName = "Path"
        ' An empty or missing Path leaves sPickupDir empty, which disables forwarding.
        sPickupDir = ProfileGetItem(strSectionName, strKeyName, "", sIniFile)

    End Sub

    Function GetSMTPAddress(ByVal s As String) As String
        Dim nAtPos, nCloseTag, nOpenTag As Integer
        GetSMTPAddress = s

        'Make sure that string in the format of "Display Name <email address> is trimmed to and return email address
        nCloseTag = InStr(s, ">")
        nAtPos = InStr(s, "@")
        nOpenTag = InStr(s, "<")

        ' Uses the first occurrence of each character, so input with a stray ">" before the
        ' address is returned unchanged.
        If nOpenTag > 0 And nAtPos > nOpenTag And nCloseTag > nAtPos Then
            GetSMTPAddress = Mid(Left(s, nCloseTag - 1), nOpenTag + 1)
        End If

    End Function
    Function ContainsSMTPAddress(ByRef s As String) As Boolean

        ContainsSMTPAddress = False

        If Len(s) > 4 And InStr(s, ".") > 1 And InStr(s, "@") > 1 Then
            ContainsSMTPAddress = True
        End If
    End Function


End Class
End Namespace
