Option Strict Off
Option Explicit On
Module basGlobals
    Public ShortComputerName As String
    Public sPrevtxtClusterName As String
    Public blnExit As Boolean
    ''' <summary>
    ''' This is set to False while the code itself changes control text, and set back to True
    ''' afterwards.
    ''' </summary>
    Public blnRealClick As Boolean
    Public Const strAppName As String = "SpamMover"
    Public sPrevtxtPickUpText As String
    Public sExchVersion As String

    Public lvwColumnSorter4 As New ListViewColumnSorter

    Public Sub RefreshList(ByVal s As String)

        Dim i As Integer

        ' Errors are ignored here, so a failing item does not stop the rest of the loop.
        On Error Resume Next
        frmAddEdit.txtEmailAddresses.Text = s
        For i = 0 To frmAddEdit.ListView4.Items.Count - 1
            ' Matching ignores case. Every matching item is selected and all others are
            ' deselected, so passing "" clears the selection.
            If StrComp(s, frmAddEdit.ListView4.Items(i).Text, vbTextCompare) = 0 Then
                frmAddEdit.ListView4.Items(i).Selected = True
                frmAddEdit.ListView4.Items(i).EnsureVisible()
            Else
                frmAddEdit.ListView4.Items(i).Selected = False
            End If
        Next

    End Sub
    Public Sub RefreshComboTargets(ByVal s As String)

        On Error Resume Next
        ' The text is set to "" before s, so the last assignment is a real change even when s
        ' equals the current text. blnRealClick stays False for both assignments.
        blnRealClick = False
        frmAddEdit.ComboTargets.Text = ""
        frmAddEdit.ComboTargets.Text = s
        blnRealClick = True

    End Sub


    Public Sub HandleColumnClick(ByRef ColIdx As Integer, ByRef lvwColumnSorter As ListViewColumnSorter, ByVal LV As System.Windows.Forms.ListView)
        Dim Col As Object
        Dim ISel As Boolean ' whether a ListItem is selected.

        ' By default, clicking a column will cause it to be
        ' sorted in ascending order. Set a flag to sort in
        'descending order.
        On Error Resume Next
        ' Clicking the same column again reverses the direction. A new column always starts in
        ' ascending order.
        If ColIdx = lvwColumnSorter.SortColumn Then
            ' If this column is already being
            ' sorted, reverse the sort direction.
            If lvwColumnSorter.Order = SortOrder.Ascending Then
                lvwColumnSorter.Order = SortOrder.Descending
            Else
                lvwColumnSorter.Order = SortOrder.Ascending
            End If
        Else
            ' This is a new column. Sort on the new column
            ' in ascending order.
            lvwColumnSorter.SortColumn = ColIdx
            lvwColumnSorter.Order = SortOrder.Ascending
        End If

        ' Perform the sort with these new sort options.
        LV.Sort()

        'Loop through all ColumnHeader objects in the collection.
        For Each Col In LV.Columns
            'Check for the DisplayIndex property that matches the ColIdx parameter.
            If ColIdx = Col.DisplayIndex Then
                'If a match is found set the ImageKey property according to the sort order.

                If lvwColumnSorter.Order = SortOrder.Ascending Then
                    ' These keys name images in the list view's image list.
                    Col.ImageKey = "uparrow"
                Else
                    Col.ImageKey = "downarrow"
                End If
                ISel = False
                ' Check Count first, because indexing an empty SelectedItems collection throws.
                If LV.SelectedItems.Count > 0 Then
                    ISel = LV.SelectedItems(0).Selected
                End If

                If ISel Then LV.SelectedItems(0).EnsureVisible() 'this line makes the ListView scroll to make the first selected item visible
            Else
                'Set the ImageKey property to an empty string for all other
                'ColumnHeader objects.
                Col.ImageKey = ""
            End If
        Next

    End Sub

    ''' <summary>
    ''' There is no error handler here, so a ListView2 row must be selected and must have at least
    ''' four subitems.
    ''' </summary>
    Public Sub FillOutTheForm()
        Dim i As Integer
        Dim SCL2 As String
        Dim Header As String
        Dim URL As String

        Header = InstAllForm.ListView2.SelectedItems(0).SubItems(1).Text
        SCL2 = ""
        ' "SCL value is" is 12 characters long. For "SCL value is greater than 5", the last space
        ' splits the rest into "greater than" for ComboSCL1 and "5" for ComboSCL2.
        If (StrComp(Mid(Header, 1, 12), "SCL value is", vbTextCompare) = 0) Then
            frmAddEdit.Option2.Checked = True
            SCL2 = Trim(Mid(Header, 13))
            i = InStrRev(SCL2, " ")
            If (i > 0) Then
                Header = Trim(Mid(SCL2, 1, i))
                SCL2 = Trim(Mid(SCL2, i))
            End If
            frmAddEdit.ComboSMTPHeaders.Text = frmAddEdit.ComboSMTPHeaders.Items(0)
            frmAddEdit.txtValue.Text = ""
            frmAddEdit.ComboSCL1.Text = Header
            frmAddEdit.ComboSCL2.Text = SCL2
        Else
            frmAddEdit.Option1.Checked = True
            ' "Subject: spam" becomes header "Subject:", which keeps the colon, and value "spam".
            i = InStr(1, Header, ":", vbTextCompare)
            If (i > 0) Then
                SCL2 = Trim(Mid(Header, i + 1))
                Header = Trim(Mid(Header, 1, i))
            End If
            frmAddEdit.ComboSMTPHeaders.Text = Header
            frmAddEdit.txtValue.Text = SCL2
            frmAddEdit.ComboSCL1.SelectedIndex = 1
            frmAddEdit.ComboSCL2.SelectedIndex = 6
        End If

        frmAddEdit.ComboAction.Text = Trim(InstAllForm.ListView2.SelectedItems(0).SubItems(2).Text)
        URL = Trim(InstAllForm.ListView2.SelectedItems(0).SubItems(3).Text)
        ' A "delete" rule has no target. A "forward to" target goes to the address list, and any
        ' other target goes to the combo box. The unused control is cleared.
        If (frmAddEdit.ComboAction.Text <> "delete") Then
            If (frmAddEdit.ComboAction.Text = "forward to") Then
                RefreshList(URL)
                RefreshComboTargets("")
            Else
                RefreshComboTargets(URL)
                RefreshList("")
            End If
        End If
        ' Both fields keep the rule's target as it was before editing.
        frmAddEdit.txtPrevURL.Text = URL
        frmAddEdit.txtPrevAddress.Text = URL

    End Sub
End Module
