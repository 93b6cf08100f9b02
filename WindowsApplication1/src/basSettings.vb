' Saves the rule list, pickup directory and cluster name shown on InstAllForm to the INI file next
' to the application, and reads them back. SaveSettings turns each ListView2 row into four
' numbered keys, rewriting the displayed "SCL value is ..." text into an IMFSCL header with a
' short brace value. RestoreSettings reverses that mapping when it rebuilds the rows. Both go
' through the basIniFile wrappers and set the shared sIniFile path before using it.
Option Strict Off
Option Explicit On
Module basSettings

    Public Sub SaveSettings(ByVal LV As System.Windows.Forms.ListView)
        Dim sKeyName As String
        Dim sHeader As String
        Dim sSection As String
        Dim sValue As String
        Dim i As Integer
        Dim Cnt As Integer
        Dim j As Integer

        On Error Resume Next
        ' Cnt ends up as the last row index, so an empty list gives -1 and no rule keys are
        ' written.
        Cnt = InstAllForm.ListView2.Items.Count
        Cnt = Cnt - 1
        blnRealClick = False
        sIniFile = ThisApp.AppPath & "\" & strAppName & ".ini"
        sSection = "SpamMover RuleSet1"
        With InstAllForm.ListView2.Items
            For i = 0 To Cnt
                sHeader = .Item(i).SubItems(1).Text
                ' A colon splits ordinary header rows, so "X-Spam: yes" gives header X-Spam and
                ' value yes; text is checked for the SCL form only when it has no colon.
                j = InStr(1, sHeader, ":")
                If (j > 0) Then
                    sValue = Trim(Mid(sHeader, j + 1))
                    sHeader = Trim(Left(sHeader, j - 1))
                ElseIf (StrComp(Left(sHeader, 12), "SCL value is", vbTextCompare) = 0) Then
                    sValue = Trim(Mid(sHeader, 13))
                    sHeader = "IMFSCL"
                    ' For example, " greater than 5" becomes " {> 5", gains a closing brace and
                    ' loses its spaces to give "{>5}", while " equal to 5" simply becomes "5".
                    sValue = Replace(sValue, "equal to", "")
                    sValue = Replace(sValue, "greater than", "{>")
                    sValue = Replace(sValue, "less than", "{<")
                    If (InStr(1, sValue, "{", vbTextCompare) > 0) Then sValue = sValue + "}"
                    sValue = Replace(sValue, " ", "")
                Else
                    ' A row in neither form is stored with its whole text as the header and an
                    ' empty value.
                    sValue = ""
                End If
                ' Keys are numbered from 1, so RestoreSettings, which also starts at 1, reads the
                ' rules back in list order.
                sKeyName = "ConditionHeader" & (i + 1)
                ProfileSaveItem(sSection, sKeyName, sHeader, sIniFile)
                sKeyName = "ConditionValue" & (i + 1)
                ProfileSaveItem(sSection, sKeyName, sValue, sIniFile)
                sKeyName = "Action" & (i + 1)
                sValue = .Item(i).SubItems(2).Text
                ProfileSaveItem(sSection, sKeyName, sValue, sIniFile)
                sKeyName = "Target" & (i + 1)
                sValue = .Item(i).SubItems(3).Text
                ProfileSaveItem(sSection, sKeyName, sValue, sIniFile)
            Next i
        End With
        sSection = "SpamMover PickupDir"
        sKeyName = "Path"
        sValue = Trim(InstAllForm.txtPickup.Text)
        ProfileSaveItem(sSection, sKeyName, sValue, sIniFile)
        sSection = "SpamMover Cluster"
        sKeyName = "Name"
        sValue = Trim(InstAllForm.txtClusterName.Text)
        ProfileSaveItem(sSection, sKeyName, sValue, sIniFile)
        blnRealClick = True

    End Sub

    Public Sub RestoreSettings(ByVal LV As System.Windows.Forms.ListView)

        Dim i As Integer
        Dim sSection As String
        Dim sKey As String
        Dim sValue As String
        Dim Header As String
        Dim Value As String
        Dim Action As String
        Dim Target As String
        Dim LI As New ListViewItem
        Dim LIS As New ListViewItem.ListViewSubItem

        RestartComPlusApp(strAppName)

        sIniFile = ThisApp.AppPath & "\" & strAppName & ".ini"
        sSection = "SpamMover RuleSet1"
        With InstAllForm.ListView2.Items
            .Clear()
            ' ProfileGetItem returns an empty string for a missing key, so reading stops at the
            ' first index whose four keys are all empty.
            For i = 1 To 32767
                sKey = "ConditionHeader" & i
                Header = ProfileGetItem(sSection, sKey, "", sIniFile)
                sKey = "ConditionValue" & i
                Value = ProfileGetItem(sSection, sKey, "", sIniFile)
                sKey = "Action" & i
                Action = ProfileGetItem(sSection, sKey, "", sIniFile)
                sKey = "Target" & i
                Target = ProfileGetItem(sSection, sKey, "", sIniFile)
                If ((Len(Header) < 1) And (Len(Value) < 1) And (Len(Action) < 1) And (Len(Target) < 1)) Then
                    Exit For
                End If
                ' The row text is the rule number, and subitems 1 to 3 hold condition, action and
                ' target, the same columns SaveSettings reads.
                LI = InstAllForm.ListView2.Items.Add(CStr(i))
                ' This reverses the save mapping: "{>5}" becomes "greater than 5}" and loses its
                ' brace, giving "SCL value is greater than 5", while a plain "5" becomes "SCL
                ' value is equal to 5".
                If Left(Header, 6) = "IMFSCL" Then
                    If (InStr(1, Value, "{", vbTextCompare) < 1) Then
                        Value = "equal to " & Value
                    Else
                        Value = Replace(Value, "{>", "greater than ")
                        Value = Replace(Value, "{<", "less than ")
                    End If
                    Value = Replace(Value, "}", "")
                    Value = "SCL value is " & Value
                    LI.SubItems.Add(Value)
                Else
                    ' Other headers are joined back as "Header: Value", the form that SaveSettings
                    ' splits at the colon.
                    LI.SubItems.Add(Header & ": " & Value)
                End If
                LI.SubItems.Add(Action)
                LI.SubItems.Add(Target)

                LI = Nothing
            Next i
        End With

        sSection = "SpamMover PickupDir"
        sKey = "Path"
        sValue = ProfileGetItem(sSection, sKey, "", sIniFile)
        ' A missing or empty path falls back to the Exchange transport Replay directory.
        If (Len(sValue) < 1) Then
            sValue = "c:\Program files\Microsoft\Exchange Server\TransportRoles\Replay"
        End If
        blnRealClick = False
        InstAllForm.txtPickup.Text = sValue
        blnRealClick = True
        sPrevtxtPickUpText = sValue
        sSection = "SpamMover Cluster"
        sKey = "Name"
        sValue = ProfileGetItem(sSection, sKey, "", sIniFile)
        ' With no stored name, the cluster name defaults to the local short computer name.
        If (Len(sValue) < 1) Then
            sValue = ShortComputerName
        End If
        blnRealClick = False
        InstAllForm.txtClusterName.Text = sValue
        sPrevtxtClusterName = sValue
        blnRealClick = True

        InstAllForm.btnEnable()

    End Sub

    Public Sub FillOutPickupDirList()

        On Error Resume Next

        Dim rootPath As String

        rootPath = "c:\Program files\Microsoft\Exchange Server\TransportRoles\Replay"


    End Sub

End Module
