<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddEdit
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAddEdit))
        Me.Option1 = New System.Windows.Forms.RadioButton
        Me.Option2 = New System.Windows.Forms.RadioButton
        Me.ComboSCL1 = New System.Windows.Forms.ComboBox
        Me.ComboSCL2 = New System.Windows.Forms.ComboBox
        Me.ComboSMTPHeaders = New System.Windows.Forms.ComboBox
        Me.txtValue = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.ComboAction = New System.Windows.Forms.ComboBox
        Me.txtEmailAddresses = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.ListView4 = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(5), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.txtPrevURL = New System.Windows.Forms.TextBox
        Me.txtPrevAddress = New System.Windows.Forms.TextBox
        Me.ComboTargets = New System.Windows.Forms.ComboBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.TextBox13 = New System.Windows.Forms.TextBox
        Me.TextBox14 = New System.Windows.Forms.TextBox
        Me.TextBox11 = New System.Windows.Forms.TextBox
        Me.TextBox12 = New System.Windows.Forms.TextBox
        Me.TextBox9 = New System.Windows.Forms.TextBox
        Me.TextBox10 = New System.Windows.Forms.TextBox
        Me.TextBox7 = New System.Windows.Forms.TextBox
        Me.TextBox8 = New System.Windows.Forms.TextBox
        Me.TextBox5 = New System.Windows.Forms.TextBox
        Me.TextBox6 = New System.Windows.Forms.TextBox
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me.TextBox4 = New System.Windows.Forms.TextBox
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Option1
        '
        Me.Option1.AutoSize = True
        Me.Option1.Checked = True
        Me.Option1.Location = New System.Drawing.Point(12, 62)
        Me.Option1.Name = "Option1"
        Me.Option1.Size = New System.Drawing.Size(14, 13)
        Me.Option1.TabIndex = 0
        Me.Option1.TabStop = True
        Me.Option1.UseVisualStyleBackColor = True
        '
        'Option2
        '
        Me.Option2.AutoSize = True
        Me.Option2.Location = New System.Drawing.Point(12, 12)
        Me.Option2.Name = "Option2"
        Me.Option2.Size = New System.Drawing.Size(84, 17)
        Me.Option2.TabIndex = 1
        Me.Option2.TabStop = True
        Me.Option2.Text = "SCL value is"
        Me.Option2.UseVisualStyleBackColor = True
        '
        'ComboSCL1
        '
        Me.ComboSCL1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboSCL1.FormattingEnabled = True
        Me.ComboSCL1.Items.AddRange(New Object() {"less than", "equal to", "greater than"})
        Me.ComboSCL1.Location = New System.Drawing.Point(102, 11)
        Me.ComboSCL1.Name = "ComboSCL1"
        Me.ComboSCL1.Size = New System.Drawing.Size(121, 21)
        Me.ComboSCL1.TabIndex = 3
        '
        'ComboSCL2
        '
        Me.ComboSCL2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboSCL2.FormattingEnabled = True
        Me.ComboSCL2.Items.AddRange(New Object() {"-1", "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
        Me.ComboSCL2.Location = New System.Drawing.Point(226, 11)
        Me.ComboSCL2.Name = "ComboSCL2"
        Me.ComboSCL2.Size = New System.Drawing.Size(33, 21)
        Me.ComboSCL2.TabIndex = 4
        '
        'ComboSMTPHeaders
        '
        Me.ComboSMTPHeaders.FormattingEnabled = True
        Me.ComboSMTPHeaders.Items.AddRange(New Object() {"From:", "To:", "CC:", "Subject:", "X-SMSMSE-SCL:", "X-Spam-Flag:", "X-Spam-Status:", "Return-Path:"})
        Me.ComboSMTPHeaders.Location = New System.Drawing.Point(32, 60)
        Me.ComboSMTPHeaders.Name = "ComboSMTPHeaders"
        Me.ComboSMTPHeaders.Size = New System.Drawing.Size(104, 21)
        Me.ComboSMTPHeaders.TabIndex = 5
        '
        'txtValue
        '
        Me.txtValue.Location = New System.Drawing.Point(140, 60)
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Size = New System.Drawing.Size(117, 20)
        Me.txtValue.TabIndex = 6
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(12, 35)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(260, 5)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(29, 43)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(73, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "SMTP header"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(275, 11)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(37, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Action"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(402, 11)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(38, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Target"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(139, 43)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(34, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Value"
        '
        'ComboAction
        '
        Me.ComboAction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboAction.FormattingEnabled = True
        Me.ComboAction.Items.AddRange(New Object() {"move to", "delete", "forward to"})
        Me.ComboAction.Location = New System.Drawing.Point(278, 28)
        Me.ComboAction.Name = "ComboAction"
        Me.ComboAction.Size = New System.Drawing.Size(121, 21)
        Me.ComboAction.TabIndex = 12
        '
        'txtEmailAddresses
        '
        Me.txtEmailAddresses.Location = New System.Drawing.Point(405, 28)
        Me.txtEmailAddresses.Name = "txtEmailAddresses"
        Me.txtEmailAddresses.Size = New System.Drawing.Size(271, 20)
        Me.txtEmailAddresses.TabIndex = 23
        Me.txtEmailAddresses.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(275, 86)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(71, 13)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "Select Target"
        '
        'ListView4
        '
        Me.ListView4.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.ListView4.FullRowSelect = True
        Me.ListView4.GridLines = True
        Me.ListView4.HideSelection = False
        Me.ListView4.Location = New System.Drawing.Point(278, 104)
        Me.ListView4.MultiSelect = False
        Me.ListView4.Name = "ListView4"
        Me.ListView4.ShowItemToolTips = True
        Me.ListView4.Size = New System.Drawing.Size(398, 188)
        Me.ListView4.SmallImageList = Me.ImageList2
        Me.ListView4.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ListView4.TabIndex = 17
        Me.ListView4.UseCompatibleStateImageBehavior = False
        Me.ListView4.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "E-mail Address"
        Me.ColumnHeader1.Width = 152
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Display Name"
        Me.ColumnHeader2.Width = 150
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Type"
        Me.ColumnHeader3.Width = 78
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.White
        Me.ImageList2.Images.SetKeyName(0, "user")
        Me.ImageList2.Images.SetKeyName(1, "userdisabled")
        Me.ImageList2.Images.SetKeyName(2, "group")
        Me.ImageList2.Images.SetKeyName(3, "pf")
        Me.ImageList2.Images.SetKeyName(4, "contact")
        Me.ImageList2.Images.SetKeyName(5, "uparrow")
        Me.ImageList2.Images.SetKeyName(6, "downarrow")
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(520, 302)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 18
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(601, 302)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 19
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'txtPrevURL
        '
        Me.txtPrevURL.Location = New System.Drawing.Point(12, 314)
        Me.txtPrevURL.Name = "txtPrevURL"
        Me.txtPrevURL.Size = New System.Drawing.Size(100, 20)
        Me.txtPrevURL.TabIndex = 20
        Me.txtPrevURL.Visible = False
        '
        'txtPrevAddress
        '
        Me.txtPrevAddress.Location = New System.Drawing.Point(142, 314)
        Me.txtPrevAddress.Name = "txtPrevAddress"
        Me.txtPrevAddress.Size = New System.Drawing.Size(100, 20)
        Me.txtPrevAddress.TabIndex = 21
        Me.txtPrevAddress.Visible = False
        '
        'ComboTargets
        '
        Me.ComboTargets.FormattingEnabled = True
        Me.ComboTargets.Items.AddRange(New Object() {"SPAM", "Inbox/SPAM", "Junk E-mail", "Deleted Items"})
        Me.ComboTargets.Location = New System.Drawing.Point(405, 28)
        Me.ComboTargets.Name = "ComboTargets"
        Me.ComboTargets.Size = New System.Drawing.Size(271, 21)
        Me.ComboTargets.TabIndex = 22
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.TextBox13)
        Me.GroupBox2.Controls.Add(Me.TextBox14)
        Me.GroupBox2.Controls.Add(Me.TextBox11)
        Me.GroupBox2.Controls.Add(Me.TextBox12)
        Me.GroupBox2.Controls.Add(Me.TextBox9)
        Me.GroupBox2.Controls.Add(Me.TextBox10)
        Me.GroupBox2.Controls.Add(Me.TextBox7)
        Me.GroupBox2.Controls.Add(Me.TextBox8)
        Me.GroupBox2.Controls.Add(Me.TextBox5)
        Me.GroupBox2.Controls.Add(Me.TextBox6)
        Me.GroupBox2.Controls.Add(Me.TextBox3)
        Me.GroupBox2.Controls.Add(Me.TextBox4)
        Me.GroupBox2.Controls.Add(Me.TextBox2)
        Me.GroupBox2.Controls.Add(Me.TextBox1)
        Me.GroupBox2.Location = New System.Drawing.Point(23, 100)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(240, 192)
        Me.GroupBox2.TabIndex = 24
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Examples"
        '
        'TextBox13
        '
        Me.TextBox13.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.TextBox13.Location = New System.Drawing.Point(119, 166)
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Size = New System.Drawing.Size(115, 20)
        Me.TextBox13.TabIndex = 13
        Me.TextBox13.Text = "{*}@yahoo.com{*}"
        '
        'TextBox14
        '
        Me.TextBox14.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.TextBox14.Location = New System.Drawing.Point(9, 166)
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.Size = New System.Drawing.Size(104, 20)
        Me.TextBox14.TabIndex = 12
        Me.TextBox14.Text = "Return-path:"
        '
        'TextBox11
        '
        Me.TextBox11.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.TextBox11.Location = New System.Drawing.Point(119, 141)
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Size = New System.Drawing.Size(115, 20)
        Me.TextBox11.TabIndex = 11
        Me.TextBox11.Text = "{?}{?}:{*}"
        '
        'TextBox12
        '
        Me.TextBox12.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.TextBox12.Location = New System.Drawing.Point(9, 141)
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Size = New System.Drawing.Size(104, 20)
        Me.TextBox12.TabIndex = 10
        Me.TextBox12.Text = "Subject:"
        '
        'TextBox9
        '
        Me.TextBox9.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.TextBox9.Location = New System.Drawing.Point(119, 116)
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Size = New System.Drawing.Size(115, 20)
        Me.TextBox9.TabIndex = 9
        Me.TextBox9.Text = "{>3.9 <11.1}"
        '
        'TextBox10
        '
        Me.TextBox10.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.TextBox10.Location = New System.Drawing.Point(9, 116)
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Size = New System.Drawing.Size(104, 20)
        Me.TextBox10.TabIndex = 8
        Me.TextBox10.Text = "X-NewHeader:"
        '
        'TextBox7
        '
        Me.TextBox7.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.TextBox7.Location = New System.Drawing.Point(119, 91)
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Size = New System.Drawing.Size(115, 20)
        Me.TextBox7.TabIndex = 7
        Me.TextBox7.Text = "No, hits={>-4.9}"
        '
        'TextBox8
        '
        Me.TextBox8.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.TextBox8.Location = New System.Drawing.Point(9, 91)
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Size = New System.Drawing.Size(104, 20)
        Me.TextBox8.TabIndex = 6
        Me.TextBox8.Text = "X-Spam-Status:"
        '
        'TextBox5
        '
        Me.TextBox5.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.TextBox5.Location = New System.Drawing.Point(119, 66)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Size = New System.Drawing.Size(115, 20)
        Me.TextBox5.TabIndex = 5
        Me.TextBox5.Text = "YES"
        '
        'TextBox6
        '
        Me.TextBox6.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.TextBox6.Location = New System.Drawing.Point(9, 66)
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Size = New System.Drawing.Size(104, 20)
        Me.TextBox6.TabIndex = 4
        Me.TextBox6.Text = "X-Spam-Flag:"
        '
        'TextBox3
        '
        Me.TextBox3.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.TextBox3.Location = New System.Drawing.Point(119, 41)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(115, 20)
        Me.TextBox3.TabIndex = 3
        Me.TextBox3.Text = "[SPAM]"
        '
        'TextBox4
        '
        Me.TextBox4.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.TextBox4.Location = New System.Drawing.Point(9, 41)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(104, 20)
        Me.TextBox4.TabIndex = 2
        Me.TextBox4.Text = "Subject:"
        '
        'TextBox2
        '
        Me.TextBox2.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.TextBox2.Location = New System.Drawing.Point(119, 16)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(115, 20)
        Me.TextBox2.TabIndex = 1
        Me.TextBox2.Text = "Spam:"
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.TextBox1.Location = New System.Drawing.Point(9, 16)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(104, 20)
        Me.TextBox1.TabIndex = 0
        Me.TextBox1.Text = "Subject:"
        '
        'frmAddEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(681, 334)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.ComboTargets)
        Me.Controls.Add(Me.txtPrevAddress)
        Me.Controls.Add(Me.txtPrevURL)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.ListView4)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtEmailAddresses)
        Me.Controls.Add(Me.ComboAction)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.txtValue)
        Me.Controls.Add(Me.ComboSMTPHeaders)
        Me.Controls.Add(Me.ComboSCL2)
        Me.Controls.Add(Me.ComboSCL1)
        Me.Controls.Add(Me.Option2)
        Me.Controls.Add(Me.Option1)
        Me.Name = "frmAddEdit"
        Me.Text = "Form1"
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Option1 As System.Windows.Forms.RadioButton
    Friend WithEvents Option2 As System.Windows.Forms.RadioButton
    Friend WithEvents ComboSCL1 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboSCL2 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboSMTPHeaders As System.Windows.Forms.ComboBox
    Friend WithEvents txtValue As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ComboAction As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ListView4 As System.Windows.Forms.ListView
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents txtPrevURL As System.Windows.Forms.TextBox
    Friend WithEvents txtPrevAddress As System.Windows.Forms.TextBox
    Friend WithEvents ComboTargets As System.Windows.Forms.ComboBox
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents txtEmailAddresses As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox13 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox14 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox11 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox12 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox10 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
End Class
