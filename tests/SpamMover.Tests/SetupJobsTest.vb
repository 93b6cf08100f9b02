' Drives the setup program's main window and its rule dialog end to end. Each test first lays out
' the store, directory, catalog and optional INI text with NewWorld, then runs on its own STA
' thread through OnUiThread, so the default form instances are new. Modal dialogs are answered
' from WithDialog's timer while the click that opened them still waits. Assertions about a
' dialog's result therefore run after it has closed. Results are checked both in the controls and
' in the INI or catalog files the program writes.
Imports System.IO
Imports WindowsApplication1

''' <summary>The setup program's jobs, through its windows as the program starts them.</summary>
Public Class SetupJobsTest
    ''' <summary>
    ''' One rule set with two rules: a Subject match that deletes (target &lt;NULL&gt;), and an SCL
    ''' greater-than-5 rule that moves to Junk. It also holds a replay folder path. Several tests
    ''' start from this text.
    ''' </summary>
    Private Const TwoRules As String = "[SpamMover RuleSet1]" & vbCrLf &
        "ConditionHeader1=Subject" & vbCrLf & "ConditionValue1=[SPAM]" & vbCrLf & "Action1=delete" & vbCrLf & "Target1=<NULL>" & vbCrLf &
        "ConditionHeader2=IMFSCL" & vbCrLf & "ConditionValue2={>5}" & vbCrLf & "Action2=move to" & vbCrLf & "Target2=Junk" & vbCrLf &
        "[SpamMover PickupDir]" & vbCrLf & "Path=/tmp/replay" & vbCrLf

    ''' <summary>
    ''' Returns the default frmAddEdit instance, which the tests treat as the dialog that Add and
    ''' Edit open on this thread.
    ''' </summary>
    Private Shared ReadOnly Property Dialog As frmAddEdit
        Get
            Return WindowsApplication1.My.MyProject.Forms.frmAddEdit
        End Get
    End Property

    ''' <summary>
    ''' Joins columns 1 to 3 of each rule row with "|", for example "Subject:
    ''' [SPAM]|delete|&lt;NULL&gt;", so one string checks a rule's condition, action and target.
    ''' </summary>
    Private Shared Function RuleTexts(ByVal f As InstAllForm) As String()
        Return f.ListView2.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text & "|" & i.SubItems(2).Text & "|" & i.SubItems(3).Text).ToArray()
    End Function

    <Fact>
    Public Sub J1_StartShowsTitleStatusSettingsAndMailboxes()
        NewWorld(TwoRules)
        OnUiThread(Sub()
                       Dim f As InstAllForm = StartMainWindow()
                       Assert.Equal("SpamMover setup (DEMO)", f.Text)
                       ' The catalog starts empty, so the status line names the missing COM+
                       ' object and the button offers Install.
                       Assert.Equal("Status: stopped. Reason: COM+ object is not installed.", f.ToolStripStatusLabel3.Text)
                       Assert.Equal("Install", f.btnInstall.Text)
                       Assert.Equal({"Subject: [SPAM]|delete|<NULL>", "SCL value is greater than 5|move to|Junk"}, RuleTexts(f))
                       Assert.Equal("/tmp/replay", f.txtPickup.Text)
                       Assert.Equal("MAIL01", f.txtClusterName.Text)
                       Assert.Equal(SystemMailbox, f.ListView1.Items(0).Text)
                       Assert.Equal({"Alice Smith", "Bob Gone", "TEST User"}, f.ListView3.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
                       Assert.True(f.ListView3.Items(2).Font.Bold)
                       Assert.Equal("disabled", f.ListView3.Items(1).SubItems(3).Text)
                   End Sub)
    End Sub

    <Fact>
    Public Sub J1_BatchModeClosesAfterTheFirstRefresh()
        NewWorld()
        ' "-b" starts batch mode. The program must close by itself after its first refresh, within
        ' 60 seconds, with exit code 0.
        Dim p As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(BinDir, "WindowsApplication1.exe") & """ -b") With {.UseShellExecute = False})
        Assert.True(p.WaitForExit(60000))
        Assert.Equal(0, p.ExitCode)
    End Sub

    <Fact>
    Public Sub J2_AddRuleIsSavedOnlyWhenComplete()
        NewWorld()
        ' Starts as True, so the assertion below fails if the dialog step never ran.
        Dim okWhileIncomplete As Boolean = True
        OnUiThread(Sub()
                       Dim f As InstAllForm = StartMainWindow()
                       ' The ready check waits until the dialog is visible and its sComboAction
                       ' field is set, and only then fills it in.
                       WithDialog(Sub() f.cmdAdd.PerformClick(),
                                  Function() Dialog.Visible AndAlso Dialog.sComboAction IsNot Nothing,
                                  Sub()
                                      Dialog.ComboSMTPHeaders.Text = "Subject:"
                                      Dialog.txtValue.Text = "[SPAM]"
                                      ' Index 2 is the forward action, as the saved "forward to"
                                      ' shows. While the address box holds something that is not
                                      ' an address, OK must stay disabled.
                                      Dialog.ComboAction.SelectedIndex = 2
                                      Dialog.txtEmailAddresses.Text = "not an address"
                                      okWhileIncomplete = Dialog.cmdOK.Enabled
                                      Dialog.txtEmailAddresses.Text = "dan@partner.example"
                                      ' Coming back to the dialog from another window keeps what was typed.
                                      Dialog.GetType().GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Dialog, {EventArgs.Empty})
                                      Dialog.cmdOK.PerformClick()
                                  End Sub)
                       ' An Add opens the dialog with the caption "New Rule".
                       Assert.Equal("New Rule", Dialog.Text)
                       Assert.Equal({"Subject: [SPAM]|forward to|dan@partner.example"}, RuleTexts(f))
                       Assert.True(f.Enabled)
                       ' Cancel adds no rule, and the main window is enabled again afterwards.
                       WithDialog(Sub() f.cmdAdd.PerformClick(), Function() Dialog.Visible, Sub() Dialog.cmdCancel.PerformClick())
                       Assert.True(f.Enabled)
                       Assert.Single(RuleTexts(f))
                   End Sub)
        Assert.False(okWhileIncomplete)
        Dim ini As String = File.ReadAllText(IniFile)
        Assert.Contains("[SpamMover RuleSet1]", ini)
        ' The new rule is written to RuleSet1 in the four-key form, as rule 1.
        Assert.Contains("ConditionHeader1=Subject" & vbCrLf & "ConditionValue1=[SPAM]" & vbCrLf & "Action1=forward to" & vbCrLf & "Target1=dan@partner.example", ini)
    End Sub

    <Fact>
    Public Sub J3_EditRuleUpdatesTheSelectedRule()
        NewWorld(TwoRules)
        Dim filledHeader As String = Nothing
        OnUiThread(Sub()
                       Dim f As InstAllForm = StartMainWindow()
                       ' Selects the SCL rule in row 1 as a click would, so Edit opens on it.
                       ClickRow(f.ListView2, 1)
                       WithDialog(Sub() f.cmdEdit.PerformClick(),
                                  Function() Dialog.Visible AndAlso Dialog.sComboAction IsNot Nothing,
                                  Sub()
                                      ' The dialog is filled from the rule's encoding: {>5} shows
                                      ' as "greater than" and "5", with the target Junk.
                                      filledHeader = Dialog.ComboSCL1.Text & " " & Dialog.ComboSCL2.Text & " " & Dialog.ComboTargets.Text
                                      ' Index 8 of the SCL value list is saved as 7, as the row
                                      ' text and the {>7} in the file confirm.
                                      Dialog.ComboSCL2.SelectedIndex = 8
                                      Dialog.cmdOK.PerformClick()
                                  End Sub)
                       Assert.Equal("Edit Rule", Dialog.Text)
                       Assert.Equal("SCL value is greater than 7|move to|Junk", RuleTexts(f)(1))
                       Assert.True(f.Enabled)
                   End Sub)
        Assert.Equal("greater than 5 Junk", filledHeader)
        Assert.Contains("ConditionValue2={>7}", File.ReadAllText(IniFile))
    End Sub

    <Fact>
    Public Sub J4_DeleteAsksThenDeletesAndDeleteAllEmptiesTheRules()
        NewWorld(TwoRules)
        OnUiThread(Sub()
                       Dim f As InstAllForm = StartMainWindow()
                       ' A click on the list's empty part clears the selection; the rule buttons follow it.
                       ClickRow(f.ListView2, 1)
                       f.ListView2.SelectedItems.Clear()
                       ' With nothing selected, Delete, Edit and Move Up are all disabled.
                       Assert.False(f.cmdDelete.Enabled OrElse f.cmdEdit.Enabled OrElse f.cmdMoveUp.Enabled)
                       ClickRow(f.ListView2, 0)
                       ' The answer step is empty because the ready check itself presses Yes in
                       ' the confirmation box; once it returns True, the timer stops.
                       WithDialog(Sub() f.cmdDelete.PerformClick(), Function() AnswerMessageBox("Yes"), Sub() Return)
                       Assert.Equal({"SCL value is greater than 5|move to|Junk"}, RuleTexts(f))
                       Assert.DoesNotContain("[SPAM]", File.ReadAllText(IniFile))
                       ' Delete All also asks first. Afterwards the list is empty and no
                       ' ConditionHeader key remains in the file. The status line keeps its
                       ' not-installed text.
                       WithDialog(Sub() f.cmdDeleteAll.PerformClick(), Function() AnswerMessageBox("Yes"), Sub() Return)
                       Assert.Empty(RuleTexts(f))
                       Assert.Equal("Status: stopped. Reason: COM+ object is not installed.", f.ToolStripStatusLabel3.Text)
                   End Sub)
        Assert.DoesNotContain("ConditionHeader", File.ReadAllText(IniFile))
    End Sub

    <Fact>
    Public Sub J5_MoveDownAndUpReorderAndSaveWithTheSelection()
        NewWorld(TwoRules)
        OnUiThread(Sub()
                       Dim f As InstAllForm = StartMainWindow()
                       ClickRow(f.ListView2, 0)
                       ' Moving down keeps the moved rule selected at its new row and saves at
                       ' once. The SCL rule is already rule 1 in the file while the window is
                       ' still open.
                       f.cmdMoveDown.PerformClick()
                       Assert.Equal({"SCL value is greater than 5|move to|Junk", "Subject: [SPAM]|delete|<NULL>"}, RuleTexts(f))
                       Assert.True(f.ListView2.Items(1).Selected)
                       Assert.Contains("ConditionHeader1=IMFSCL", File.ReadAllText(IniFile))
                       ' Move Up acts on the still-selected row and restores the first order,
                       ' which the file also holds once the thread ends.
                       f.cmdMoveUp.PerformClick()
                       Assert.Equal("Subject: [SPAM]|delete|<NULL>", RuleTexts(f)(0))
                       Assert.True(f.ListView2.Items(0).Selected)
                   End Sub)
        Assert.Contains("ConditionHeader1=Subject", File.ReadAllText(IniFile))
    End Sub

    <Fact>
    Public Sub J6_RefreshReadsAnOutsideEdit()
        NewWorld(TwoRules)
        OnUiThread(Sub()
                       Dim f As InstAllForm = StartMainWindow()
                       ' The INI is changed from outside the window. Only Refresh reads it back
                       ' into the list, so row 1 then shows the new target.
                       File.WriteAllText(IniFile, File.ReadAllText(IniFile).Replace("Target2=Junk", "Target2=Spam Box"))
                       f.cmdRefreshRules.PerformClick()
                       Assert.Equal("SCL value is greater than 5|move to|Spam Box", RuleTexts(f)(1))
                   End Sub)
    End Sub

    <Fact>
    Public Sub J7_ReplayDirectoryChangeIsSavedAndShown()
        NewWorld(TwoRules)
        Dim chosen As String = Path.Combine(StateDir, "replay")
        Directory.CreateDirectory(chosen)
        OnUiThread(Sub()
                       Dim f As InstAllForm = StartMainWindow()
                       ' The new path is typed first. Change confirms with an OK message box and
                       ' then keeps the path shown and saves it under [SpamMover PickupDir].
                       f.txtPickup.Text = chosen
                       WithDialog(Sub() f.btnPickUpChange.PerformClick(), Function() AnswerMessageBox("OK"), Sub() Return)
                       Assert.Equal(chosen, f.txtPickup.Text)
                   End Sub)
        Assert.Contains("[SpamMover PickupDir]" & vbCrLf & "Path=" & chosen, File.ReadAllText(IniFile))
    End Sub

    <Fact>
    Public Sub J8_ClusterNameEditChangeResetAndItsMailboxes()
        NewWorld(TwoRules)
        OnUiThread(Sub()
                       Dim f As InstAllForm = StartMainWindow()
                       ' A name that differs from the saved one turns red and enables Reset. Reset
                       ' brings back the computer's name and disables Change.
                       f.txtClusterName.Text = "MAIL02"
                       Assert.Equal(Color.Red, f.txtClusterName.ForeColor)
                       Assert.True(f.btnClusterNameReset.Enabled)
                       f.btnClusterNameReset.PerformClick()
                       Assert.Equal("MAIL01", f.txtClusterName.Text)
                       Assert.False(f.btnClusterNameChange.Enabled)
                       f.txtClusterName.Text = "MAIL02"
                       ' Change saves the name under [SpamMover Cluster] and turns the text black.
                       ' Refreshing the mailboxes then reads the other server's directory entries,
                       ' which adds a row the start list lacked.
                       f.btnClusterNameChange.PerformClick()
                       Assert.Equal(Color.Black, f.txtClusterName.ForeColor)
                       f.cmdRefreshFolders.PerformClick()
                       Assert.Contains("Carol Far", f.ListView3.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                   End Sub)
        Assert.Contains("[SpamMover Cluster]" & vbCrLf & "Name=MAIL02", File.ReadAllText(IniFile))
    End Sub

    <Fact>
    Public Sub J9_InstallAndUninstallTheComPlusObject()
        NewWorld(TwoRules)
        ' The catalog path is taken from the environment NewWorld set, so the file can still be
        ' read after the UI thread ends.
        Dim catalog As String = Environment.GetEnvironmentVariable("STUB_COMPLUS_CATALOG")
        OnUiThread(Sub()
                       Dim f As InstAllForm = StartMainWindow()
                       ' Install adds the object, whose ProgID the catalog file then holds, and
                       ' shows it started. A second press uninstalls it and leaves no SpamMover
                       ' entry in the file.
                       f.btnInstall.PerformClick()
                       Assert.Equal("Uninstall", f.btnInstall.Text)
                       Assert.Equal("COM+ object ""SpamMover"" is installed.", f.Label8.Text)
                       Assert.Equal("Status: started", f.ToolStripStatusLabel3.Text)
                       Assert.Contains("ProgID=""SpamMover.SpamMover.SpamMoverCls""", File.ReadAllText(catalog))
                       f.btnInstall.PerformClick()
                       Assert.Equal("Install", f.btnInstall.Text)
                       Assert.Equal("Status: stopped. Reason: COM+ object is not installed.", f.ToolStripStatusLabel3.Text)
                   End Sub)
        Assert.DoesNotContain("SpamMover", File.ReadAllText(catalog))
    End Sub

    <Fact>
    Public Sub J10_StoreWideRegistrationIsShownAndRemovedButNotCreated()
        NewWorld()
        Dim reg As String = Path.Combine(MailboxDir(SystemMailbox), "StoreEvents", "GlobalEvents", "SpamMover.reg")
        Dim refused As Boolean = False
        OnUiThread(Sub()
                       Dim f As InstAllForm = StartMainWindow()
                       f.btnInstall.PerformClick()
                       ' Creates the store-wide registration directly, with MatchScope ANY and
                       ' priority 65535. A non-empty return means it was made.
                       Assert.NotEqual("", f.CreateRegistrationItem(f.FolderURL & "/" & SystemMailbox, "StoreEvents/GlobalEvents", "SpamMover.reg", "onsyncsave",
                                                                     "SpamMover.SpamMover.SpamMoverCls", "ANY", " WHERE ""DAV:ishidden"" = FALSE", "65535", False))
                       f.cmdRefreshSW.PerformClick()
                       Assert.True(f.ListView1.Items(0).Checked)
                       ' Unchecking the row turns it red until Change removes the registration
                       ' file.
                       f.ListView1.Items(0).Checked = False
                       Assert.Equal(Color.Red, f.ListView1.Items(0).ForeColor)
                       f.btnChangeSW.PerformClick()
                       Assert.False(File.Exists(reg))
                       f.cmdRefreshSW.PerformClick()
                       ' Checking the row again brings up a message box, which the test answers
                       ' with OK and records. The Change after it still leaves no file, so
                       ' store-wide registrations are removed here but not created.
                       WithDialog(Sub() f.ListView1.Items(0).Checked = True, Function() AnswerMessageBox("OK"), Sub() refused = True)
                       f.btnChangeSW.PerformClick()
                   End Sub)
        Assert.True(refused)
        Assert.False(File.Exists(reg))
    End Sub

    <Fact>
    Public Sub J11_PerMailboxRegistrationOfABoldMailboxIsCreatedShownAndRemoved()
        NewWorld()
        Dim reg As String = Path.Combine(MailboxDir("testuser"), "Inbox", "SpamMover.reg")
        Dim refused As Boolean = False
        OnUiThread(Sub()
                       Dim f As InstAllForm = StartMainWindow()
                       ' An in-range priority is set before Install, so registrations made later
                       ' carry it.
                       f.txtPriority.Text = "100"
                       f.btnInstall.PerformClick()
                       ' Checking the first mailbox row is refused with a message box, and the row
                       ' is not turned red. The third, bold row can be checked; it turns red until
                       ' Change writes its Inbox registration.
                       WithDialog(Sub() f.ListView3.Items(0).Checked = True, Function() AnswerMessageBox("OK"), Sub() refused = True)
                       Assert.NotEqual(Color.Red, f.ListView3.Items(0).ForeColor)
                       f.ListView3.Items(2).Checked = True
                       Assert.Equal(Color.Red, f.ListView3.Items(2).ForeColor)
                       f.btnChange.PerformClick()
                       Assert.True(File.Exists(reg))
                       ' After a refresh the row shows as checked from the registration file.
                       ' Unchecking it and pressing Change remove the file, and no other mailbox
                       ' ever got one.
                       f.cmdRefreshFolders.PerformClick()
                       Assert.True(f.ListView3.Items(2).Checked)
                       f.ListView3.Items(2).Checked = False
                       f.btnChange.PerformClick()
                   End Sub)
        Assert.True(refused)
        Assert.False(File.Exists(reg))
        Assert.False(File.Exists(Path.Combine(MailboxDir("alice"), "Inbox", "SpamMover.reg")))
    End Sub

    <Fact>
    Public Sub J12_AddressPickerListsRecipientsWithKindAndCopiesOnClick()
        NewWorld()
        Dim kinds As String() = Nothing
        Dim copied As String = Nothing
        OnUiThread(Sub()
                       Dim f As InstAllForm = StartMainWindow()
                       ' The recipient list is read before the dialog opens. It is sorted by
                       ' address, with each recipient's kind in column 2.
                       kinds = Dialog.ListView4.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & "|" & i.SubItems(2).Text).ToArray()
                       WithDialog(Sub() f.cmdAdd.PerformClick(),
                                  Function() Dialog.Visible AndAlso Dialog.sComboAction IsNot Nothing,
                                  Sub()
                                      Dialog.ComboAction.SelectedIndex = 2
                                      ' In forward mode, a click on row 2 copies that row's
                                      ' address into the address box.
                                      ClickRow(Dialog.ListView4, 2)
                                      copied = Dialog.txtEmailAddresses.Text
                                      Dialog.cmdCancel.PerformClick()
                                  End Sub)
                   End Sub)
        Assert.Equal({"alice@example.local|User", "announcements@example.local|Public Folder", "bob@example.local|User (disabled)", "carol@example.local|User",
                      "dan@partner.example|Contact", "sales@example.local|Group", "testuser@example.local|User"}, kinds)
        Assert.Equal("bob@example.local", copied)
    End Sub

    <Fact>
    Public Sub J13_ColumnClickSortsAndASecondClickReverses()
        NewWorld()
        OnUiThread(Sub()
                       Dim f As InstAllForm = StartMainWindow()
                       Dim column As Func(Of ListView, Integer, String) = Function(lv, c)
                                                                             ' Raises ColumnClick through the protected
                                                                             ' OnColumnClick and returns the column's texts after
                                                                             ' the sort. A first click on a column sorts
                                                                             ' ascending; a second click on the same column
                                                                             ' reverses it.
                                                                             lv.GetType().GetMethod("OnColumnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(lv, {New ColumnClickEventArgs(c)})
                                                                             Return String.Join(",", lv.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(c).Text))
                                                                         End Function
                       Assert.Equal("alice,bob,testuser", column(f.ListView3, 2))
                       Assert.Equal("testuser,bob,alice", column(f.ListView3, 2))
                       Dim addresses As New List(Of String)
                       WithDialog(Sub() f.cmdAdd.PerformClick(),
                                  Function() Dialog.Visible AndAlso Dialog.sComboAction IsNot Nothing,
                                  Sub()
                                      addresses.Add(column(Dialog.ListView4, 2))
                                      addresses.Add(column(Dialog.ListView4, 2))
                                      Dialog.cmdCancel.PerformClick()
                                  End Sub)
                       ' Kinds sort as plain text, so "User (disabled)" follows "User" when
                       ' ascending and comes first when descending.
                       Assert.Equal({"Contact,Group,Public Folder,User,User,User,User (disabled)", "User (disabled),User,User,User,Public Folder,Group,Contact"}, addresses)
                   End Sub)
    End Sub

    <Fact>
    Public Sub J14_ErrorsAreListedClearedAndExitCloses()
        NewWorld()
        ' With one mailbox folder removed, the first refresh fails for that mailbox. The error box
        ' then lists a timestamped line with the mailbox URL and ERROR.
        Directory.Delete(MailboxDir("alice"), True)
        OnUiThread(Sub()
                       Dim f As InstAllForm = StartMainWindow()
                       Assert.True(f.txtErr.Visible)
                       Assert.Matches("^\[.+\] http://MAIL01\.example\.local/exchange/alice - ERROR: ", f.txtErr.Text)
                       ' Command3 clears the error box and hides it. Command2 closes the main
                       ' window.
                       f.Command3.PerformClick()
                       Assert.False(f.txtErr.Visible)
                       f.Command2.PerformClick()
                       Assert.True(f.IsDisposed OrElse Not f.Visible)
                   End Sub)
    End Sub

    <Fact>
    Public Sub J15_PriorityIsKeptWithinItsRange()
        NewWorld()
        OnUiThread(Sub()
                       Dim f As InstAllForm = StartMainWindow()
                       f.txtPriority.Text = "70000"
                       ' The range check runs on key up, so 70000 is cut down to the top of the
                       ' range, 65535.
                       f.txtPriority.GetType().GetMethod("OnKeyUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f.txtPriority, {New KeyEventArgs(Keys.D0)})
                       Assert.Equal("65535", f.txtPriority.Text)
                   End Sub)
    End Sub

    <Fact>
    Public Sub J16_WebsiteLinkOpensTheBrowser()
        NewWorld()
        OnUiThread(Sub()
                       Dim f As InstAllForm = StartMainWindow()
                       ' The status-bar link hands its target to the browser, which writes it to
                       ' the log file. The test waits up to 10 seconds for that file, since it can
                       ' appear after the click returns.
                       f.ToolStripStatusLabel2.PerformClick()
                   End Sub)
        Dim log As String = Environment.GetEnvironmentVariable("STUB_BROWSER_LOG")
        PumpUntil(Function() File.Exists(log), 10)
        Assert.Equal("http://www.garnovo.com", File.ReadAllText(log).Trim())
    End Sub

End Class
