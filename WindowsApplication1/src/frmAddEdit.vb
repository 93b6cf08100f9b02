''' <summary>
''' Edits one mail rule in a dialog: either a header rule (Option1, header plus value) or an SCL
''' rule (two SCL combo boxes), with the action "move to", "delete" or "forward to". Each time the
''' form is shown, VisibleChanged fills or resets the controls, copies their text into the public s*
''' fields and clears the blnChanged flags, then sets blnRealClick so the change handlers start
''' comparing. Each handler marks its control red when its text differs from that copy and calls
''' SetcmdOK, which enables OK from the field contents and the chosen action. cmdOK_Click builds the
''' rule strings, adds or updates a row in InstAllForm.ListView2, hides the form, then calls
''' SaveSettings and RestoreSettings on that list and reselects the row.
''' </summary>
Public Class frmAddEdit
    ''' <summary>
    ''' Each flag is set by a change handler and cleared on every show. Flag 1 is shared by
    ''' ComboSCL1 and ComboSMTPHeaders, and flag 2 by ComboSCL2 and txtValue, so whichever of the
    ''' pair changed last decides the flag.
    ''' </summary>
    Public blnChanged1 As Boolean
    Public blnChanged2 As Boolean
    Public blnChanged3 As Boolean
    Public blnChanged4 As Boolean
    Public blnChanged5 As Boolean

    ''' <summary>
    ''' Control text copied at the end of VisibleChanged. Handlers compare against it with
    ''' case-insensitive StrComp, so a change in letter case alone does not count as a change.
    ''' </summary>
    Public sComboSMTPheaders As String
    Public stxtValue As String
    Public sComboSCL1 As String
    Public sComboSCL2 As String

    Public sComboAction As String
    Public sComboTargets As String
    Public stxtEmailAddresses As String

    Public Sub New()
        InitializeComponent()
        ' The same sorter instance is passed to HandleColumnClick when a ListView4 column header
        ' is clicked.
        lvwColumnSorter4 = New ListViewColumnSorter()
        ListView4.ListViewItemSorter = lvwColumnSorter4
    End Sub

    Private Sub frmAddEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub


    ''' <summary>
    ''' This fills the dialog each time it is shown, not on activation, so going back to it from
    ''' another window keeps the user's edits and change marks.
    ''' </summary>
    Private Sub frmAddEdit_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ' VisibleChanged also fires on Hide, and returning here keeps hiding from resetting the
        ' fields.
        If Not Me.Visible Then Exit Sub
        ' Keeps the change handlers quiet while the code fills the controls, because the copies
        ' they compare against are not yet taken.
        blnRealClick = False
        ' The caption selects the mode. Any other caption fills nothing but still clears the flags
        ' and takes new copies.
        If Me.Text = "New Rule" Then
            ComboSMTPHeaders.Text = ComboSMTPHeaders.Items(0)
            txtValue.Text = ""
            ComboAction.SelectedIndex = 0
            ComboSCL1.SelectedIndex = 1
            ' SelectedIndex 6 needs at least seven list entries, or the assignment throws.
            ComboSCL2.SelectedIndex = 6
            ComboTargets.Text = ComboTargets.Items(0)
            txtPrevURL.Text = ""
            txtPrevAddress.Text = ""

            RefreshList("")

        ElseIf Me.Text = "Edit Rule" Then
            FillOutTheForm()
        End If
        blnExit = False

        blnChanged1 = False
        blnChanged2 = False
        blnChanged3 = False
        blnChanged4 = False
        blnChanged5 = False

        ComboSMTPHeaders.ForeColor = Color.Black
        txtValue.ForeColor = Color.Black
        ComboAction.ForeColor = Color.Black
        ComboTargets.ForeColor = Color.Black
        txtEmailAddresses.ForeColor = Color.Black
        ComboSCL1.ForeColor = Color.Black
        ComboSCL2.ForeColor = Color.Black

        cmdOK.Enabled = False

        ' The copies are taken after filling, so a red mark means the text differs from what was
        ' loaded, not from empty.
        sComboSMTPheaders = ComboSMTPHeaders.Text
        stxtValue = txtValue.Text
        sComboSCL1 = ComboSCL1.Text
        sComboSCL2 = ComboSCL2.Text
        sComboAction = ComboAction.Text
        sComboTargets = ComboTargets.Text
        stxtEmailAddresses = txtEmailAddresses.Text

        ' Called directly because ComboAction_SelectedIndexChanged skipped ShowHide while
        ' blnRealClick was False.
        ShowHide()
        blnRealClick = True
    End Sub

    Private Sub frmAddEdit_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        ' Cleared again by VisibleChanged on every show.
        blnExit = True
    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim li As New ListViewItem
        Dim lis As New ListViewItem.ListViewSubItem
        Dim i As Integer
        i = -1
        ' get the strings
        ' type of rule if SCL is spam with some number or Do the following
        Dim sAction, sPrevEmailAddress As String
        Dim sPrevURL As String
        sPrevURL = txtPrevURL.Text
        sPrevEmailAddress = txtPrevAddress.Text
        Dim sTarget, sEmailAddresses As String
        Dim sHeader, sValue As String
        sTarget = Trim(ComboTargets.Text)
        sEmailAddresses = Trim(txtEmailAddresses.Text)
        sAction = Trim(ComboAction.Text)
        ' An SCL rule is stored with the fixed header "SCL value is". Its value joins both SCL
        ' combos, so texts "X" and "Y" give the rule text "SCL value is X Y".
        If Option1.Checked = True Then
            sHeader = Trim(ComboSMTPHeaders.Text)
            sValue = Trim(txtValue.Text)
        Else
            sHeader = "SCL value is"
            sValue = Trim(ComboSCL1.Text) & " " & Trim(ComboSCL2.Text)
        End If

        ' And binds tighter than Or, so this reads: header, value or action empty, or (target
        ' empty and action "move to"), or (addresses empty and action "forward to"). An empty
        ' target with "delete" therefore passes.
        If sHeader = "" Or sValue = "" Or sAction = "" Or sTarget = "" And _
            sAction = "move to" Or sEmailAddresses = "" And sAction = "forward to" Then
            MsgBox(" Please populate all fields")
            Exit Sub
        End If

        If Option1.Checked = True Then
            ' Only header rules get the trailing colon, so "Subject" is stored as "Subject:" and
            ' "Subject:" is left as it is. sHeader cannot be empty here because of the check above.
            If Mid(sHeader, Len(sHeader), 1) <> ":" Then sHeader = sHeader & ":"
        End If
        ' Delete rules store "<NULL>" as their target. Forward rules store the address text in the
        ' target column.
        If sAction = "delete" Then
            sTarget = "<NULL>"
        ElseIf sAction = "forward to" Then
            sTarget = sEmailAddresses
            sPrevURL = sPrevEmailAddress
        End If
        If Me.Text = "New Rule" Then
            ' The new row's first column holds the row count plus one, so a list with 3 rows gets
            ' "4". The sub-items fill columns 1 to 3, the same columns the edit path writes.
            li = InstAllForm.ListView2.Items.Add(InstAllForm.ListView2.Items.Count + 1)
            i = li.Index
            li.SubItems.Add(sHeader & " " & sValue)
            li.SubItems.Add(sAction)
            li.SubItems.Add(sTarget)
            li = Nothing
        Else
            ' With nothing selected in the main list, an edit changes nothing and i stays -1, so
            ' no row is reselected below.
            If InstAllForm.ListView2.SelectedItems.Count > 0 Then
                Dim lit As ListViewItem
                lit = InstAllForm.ListView2.SelectedItems(0)
                If Option1.Checked = True Then
                    lit.SubItems(1).Text = sHeader & " " & Trim(txtValue.Text)
                Else
                    lit.SubItems(1).Text = sHeader & " " & sValue
                End If
                lit.SubItems(2).Text = Trim(ComboAction.Text)
                lit.SubItems(3).Text = sTarget
                i = lit.Index
                lit = Nothing
            End If
            ' if no selelection then will do nothing
        End If
        ' i was taken before the SaveSettings/RestoreSettings round trip and is used after it to
        ' select the row and scroll it into view.
        Me.Hide()
        SaveSettings(InstAllForm.ListView2)
        RestoreSettings(InstAllForm.ListView2)
        If i > -1 Then
            InstAllForm.ListView2.Items(i).Selected = True
            InstAllForm.ListView2.Items(i).EnsureVisible()
            InstAllForm.btnEnable()
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Hide()
    End Sub

    Sub ShowHide()
        ' Any failing assignment is skipped and the remaining ones still run.
        On Error Resume Next
        ' A delete rule hides every target control. A forward rule shows the address box,
        ' ListView4 and Label5. Any other action shows the subfolder combo.
        If ComboAction.Text = "delete" Then
            Label3.Visible = False
            ComboTargets.Visible = False
            txtEmailAddresses.Visible = False

            Label5.Visible = False
            ListView4.Visible = False
        Else
            Label3.Visible = True
            If ComboAction.Text = "forward to" Then
                ListView4.Visible = True
                Label3.Text = "Target E-mail Address:"

                Label5.Visible = True
                txtEmailAddresses.Visible = True
                ComboTargets.Visible = False
            Else
                ListView4.Visible = False
                Label3.Text = "Target Subfolder:"

                Label5.Visible = False
                txtEmailAddresses.Visible = False
                ComboTargets.Visible = True
            End If
        End If
    End Sub

    Sub SetcmdOK()
        Dim blnChanged, blnEnable As Boolean
        ' blnChanged is computed, but enabling below depends only on the field contents and the
        ' action.
        blnChanged = (blnChanged1 Or blnChanged2 Or blnChanged3 Or blnChanged4 Or blnChanged5)
        blnEnable = False
        ' The rules per action: a header rule needs a header and a value, "move to" also needs a
        ' target, and "forward to" needs a valid address. An SCL "delete" rule is always enabled.
        ' Any other action text leaves OK disabled.
        If ComboAction.Text = "move to" Then
            If Option1.Checked = True Then
                blnEnable = ((Trim(ComboSMTPHeaders.Text) <> "") And (Trim(txtValue.Text) <> "") And (Trim(ComboTargets.Text) <> ""))
            Else
                blnEnable = Trim(ComboTargets.Text) <> ""
            End If
        ElseIf ComboAction.Text = "delete" Then
            If Option1.Checked = True Then
                blnEnable = ((Trim(ComboSMTPHeaders.Text) <> "") And (Trim(txtValue.Text) <> ""))
            Else
                blnEnable = True
            End If
        ElseIf ComboAction.Text = "forward to" Then
            If Option1.Checked = True Then
                blnEnable = ((Trim(ComboSMTPHeaders.Text) <> "") And (Trim(txtValue.Text) <> "") And IsValidEmail(Trim(txtEmailAddresses.Text)))
            Else
                blnEnable = IsValidEmail(Trim(txtEmailAddresses.Text))
            End If
        End If
        cmdOK.Enabled = blnEnable
    End Sub
    Private Function IsValidEmail(ByVal email As String) As Boolean
        Dim emailFormat As String = "^\w+([-+.]\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*$"
        Return System.Text.RegularExpressions.Regex.IsMatch(email, emailFormat)
    End Function

    ' Mono raises no TextChanged when a drop-down list's selection changes, so the SCL boxes also
    ' handle SelectedIndexChanged.
    Private Sub ComboSCL1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboSCL1.TextChanged, ComboSCL1.SelectedIndexChanged
        ' Ignored while VisibleChanged fills the form.
        If blnRealClick Then
            blnChanged1 = (StrComp(ComboSCL1.Text, sComboSCL1, vbTextCompare) <> 0)
            If blnChanged1 Then
                ComboSCL1.ForeColor = Color.Red
            Else
                ComboSCL1.ForeColor = Color.Black
            End If
            SetcmdOK()
        End If

    End Sub
    Private Sub ComboSCL2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboSCL2.TextChanged, ComboSCL2.SelectedIndexChanged
        If blnRealClick Then
            blnChanged2 = (StrComp(ComboSCL2.Text, sComboSCL2, vbTextCompare) <> 0)
            If blnChanged2 Then
                ComboSCL2.ForeColor = Color.Red
            Else
                ComboSCL2.ForeColor = Color.Black
            End If
            SetcmdOK()
        End If

    End Sub
    Private Sub ComboSMTPHeaders_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboSMTPHeaders.TextChanged
        If blnRealClick Then
            ' Writes the same flag as ComboSCL1, so the colour of one control does not clear the
            ' other's flag.
            blnChanged1 = (StrComp(ComboSMTPHeaders.Text, sComboSMTPheaders, vbTextCompare) <> 0)
            If blnChanged1 Then
                ComboSMTPHeaders.ForeColor = Color.Red
            Else
                ComboSMTPHeaders.ForeColor = Color.Black
            End If
            SetcmdOK()
        End If
    End Sub
    Private Sub txtValue_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtValue.TextChanged
        If blnRealClick Then
            blnChanged2 = (StrComp(txtValue.Text, stxtValue, vbTextCompare) <> 0)
            If blnChanged2 Then
                txtValue.ForeColor = Color.Red
            Else
                txtValue.ForeColor = Color.Black
            End If
            SetcmdOK()
        End If

    End Sub
    Private Sub ComboAction_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboAction.SelectedIndexChanged
        If blnRealClick Then
            ' Runs before SetcmdOK so the visible target control matches the new action.
            ShowHide()
            blnChanged3 = (StrComp(ComboAction.Text, sComboAction, vbTextCompare) <> 0)
            If blnChanged3 Then
                ComboAction.ForeColor = Color.Red
            Else
                ComboAction.ForeColor = Color.Black
            End If
            SetcmdOK()
        End If

    End Sub
    Private Sub ComboTargets_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboTargets.TextChanged
        ' Errors in the handler are skipped, and the next statement still runs.
        On Error Resume Next
        If blnRealClick Then
            blnChanged4 = (StrComp(ComboTargets.Text, sComboTargets, vbTextCompare) <> 0)
            If blnChanged4 Then
                ComboTargets.ForeColor = Color.Red
            Else
                ComboTargets.ForeColor = Color.Black
            End If
            SetcmdOK()
        End If

    End Sub
    Private Sub txtEmailAddresses_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtEmailAddresses.TextChanged
        If blnRealClick Then
            blnChanged5 = (StrComp(txtEmailAddresses.Text, stxtEmailAddresses, vbTextCompare) <> 0)
            ' Called on every edit with the current text, and VisibleChanged calls it with "" for
            ' a new rule.
            RefreshList(txtEmailAddresses.Text)
            If blnChanged5 Then
                txtEmailAddresses.ForeColor = Color.Red
            Else
                txtEmailAddresses.ForeColor = Color.Black
            End If
            SetcmdOK()
        End If

    End Sub

    Private Sub Option2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Option2.CheckedChanged

        ' Whether OK is enabled depends on the rule type, so switching it rechecks. No change flag
        ' is kept for the option buttons.
        SetcmdOK()

    End Sub

    Private Sub Option1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Option1.CheckedChanged

        SetcmdOK()

    End Sub

    Private Sub ListView4_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView4.ColumnClick
        HandleColumnClick(e.Column, lvwColumnSorter4, ListView4)
    End Sub

    Private Sub ListView4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView4.Click
        ' Copying the clicked address into the text box raises its TextChanged when the text
        ' differs. That marks the box, calls RefreshList and rechecks OK.
        txtEmailAddresses.Text = Trim(ListView4.SelectedItems(0).Text)
    End Sub

    Private Sub TextBox5_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox5.TextChanged

    End Sub

    Private Sub TextBox6_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox6.TextChanged

    End Sub
End Class
