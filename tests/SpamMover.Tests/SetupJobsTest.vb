Imports System.IO
Imports WindowsApplication1

''' <summary>The setup program's jobs, through its main window as it starts.</summary>
Public Class SetupJobsTest

    <Fact>
    Public Sub J1_StartShowsTitleStatusSettingsAndMailboxes()
        NewWorld("[SpamMover RuleSet1]" & vbCrLf & "ConditionHeader1=Subject" & vbCrLf & "ConditionValue1=[SPAM]" & vbCrLf & "Action1=delete" & vbCrLf & "Target1=<NULL>" & vbCrLf &
                 "[SpamMover PickupDir]" & vbCrLf & "Path=/tmp/replay" & vbCrLf)
        OnUiThread(Sub()
                       Dim f As InstAllForm = StartMainWindow()
                       Assert.Equal("SpamMover setup (DEMO)", f.Text)
                       Assert.Equal("Status: stopped. Reason: COM+ object is not installed.", f.ToolStripStatusLabel3.Text)
                       Assert.Equal("Install", f.btnInstall.Text)
                       Assert.Equal("Subject: [SPAM]", f.ListView2.Items(0).SubItems(1).Text)
                       Assert.Equal("/tmp/replay", f.txtPickup.Text)
                       Assert.Equal("MAIL01", f.txtClusterName.Text)
                       Assert.Equal(SystemMailbox, f.ListView1.Items(0).Text)
                       Assert.Equal({"Alice Smith", "Bob Gone", "TEST User"}, f.ListView3.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
                       Assert.True(f.ListView3.Items(2).Font.Bold)
                       Assert.Equal("disabled", f.ListView3.Items(1).SubItems(3).Text)
                   End Sub)
    End Sub

End Class
