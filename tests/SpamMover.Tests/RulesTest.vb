' Exercises the rules that the windows rest on. The INI helpers are called directly on a file in a
' subfolder. SCL rules in SpamMover.ini are decoded into the main window's rule list and saved
' back. ListViewColumnSorter is run on bare items with no window. Each INI test starts from
' NewWorld, so the state folder and the INI file are fresh.
Imports System.IO
Imports WindowsApplication1
Imports SetupIni = WindowsApplication1.basIniFile

''' <summary>The rules the jobs rest on: the INI functions as the program calls them, the SCL
''' rule encoding of SpamMover.ini and the column sorter.</summary>
Public Class RulesTest

    <Fact>
    Public Sub IniFunctionsReadWriteAndDeleteLikeWindows()
        NewWorld()
        ' The path is written with a backslash, but the file is created and read back through
        ' Path.Combine, so the helpers must reach that same file.
        Dim ini As String = Path.Combine(StateDir, "sub\settings.ini")
        Directory.CreateDirectory(Path.Combine(StateDir, "sub"))
        File.WriteAllText(Path.Combine(StateDir, "sub", "settings.ini"), "[Other]" & vbCrLf & "Keep=1" & vbCrLf & "[Rules]" & vbCrLf & "  Name  =  padded value  " & vbCrLf)
        ' Section and key names match without regard to case, and spaces around the name and the
        ' value are trimmed: "  Name  =  padded value  " read as [rules] NAME gives "padded
        ' value".
        Assert.Equal("padded value", SetupIni.ProfileGetItem("rules", "NAME", "", ini))
        Assert.Equal("fallback", SetupIni.ProfileGetItem("Rules", "Missing", "fallback", ini))
        Assert.Equal("", SetupIni.ProfileGetItem("Nowhere", "Name", "", Path.Combine(StateDir, "none.ini")))
        ' A missing key returns the default cut short, so a 3000-character default comes back 2047
        ' characters long.
        Assert.Equal(New String("x"c, 2047), SetupIni.ProfileGetItem("Rules", "Long", New String("x"c, 3000), ini))
        ' The expected text below shows three rules. A key saved under other casing rewrites its
        ' line in place with the new spelling ("name=new"). A new key goes at the end of its
        ' section. A new section is appended at the end of the file.
        SetupIni.ProfileSaveItem("RULES", "name", "new", ini)
        SetupIni.ProfileSaveItem("Rules", "Added", "2", ini)
        SetupIni.ProfileSaveItem("Fresh", "Key", "3", ini)
        Assert.Equal("[Other]" & vbCrLf & "Keep=1" & vbCrLf & "[Rules]" & vbCrLf & "name=new" & vbCrLf & "Added=2" & vbCrLf & "[Fresh]" & vbCrLf & "Key=3" & vbCrLf,
                     File.ReadAllText(Path.Combine(StateDir, "sub", "settings.ini")))
        ' Deleting a key removes only its line. Deleting a section removes its header together
        ' with its keys.
        SetupIni.ProfileDeleteItem("Rules", "Name", ini)
        SetupIni.ProfileDeleteSection("Other", ini)
        Assert.Equal("[Rules]" & vbCrLf & "Added=2" & vbCrLf & "[Fresh]" & vbCrLf & "Key=3" & vbCrLf, File.ReadAllText(Path.Combine(StateDir, "sub", "settings.ini")))
    End Sub

    <Fact>
    Public Sub SclRulesAreEncodedForTheSinkAndDecodedBack()
        ' Rule 1 uses the SCL form {<3}. Rule 2 has a bare 5, which is shown as "equal to". Rule 3
        ' uses another header, so its braces are kept as literal text.
        NewWorld("[SpamMover RuleSet1]" & vbCrLf &
                 "ConditionHeader1=IMFSCL" & vbCrLf & "ConditionValue1={<3}" & vbCrLf & "Action1=delete" & vbCrLf & "Target1=<NULL>" & vbCrLf &
                 "ConditionHeader2=IMFSCL" & vbCrLf & "ConditionValue2=5" & vbCrLf & "Action2=move to" & vbCrLf & "Target2=Junk" & vbCrLf &
                 "ConditionHeader3=X-Spam-Status" & vbCrLf & "ConditionValue3=No, hits={>-4.9}" & vbCrLf & "Action3=delete" & vbCrLf & "Target3=<NULL>" & vbCrLf)
        Dim before As String = File.ReadAllText(IniFile)
        OnUiThread(Sub()
                       Dim f As InstAllForm = StartMainWindow()
                       Assert.Equal({"SCL value is less than 3", "SCL value is equal to 5", "X-Spam-Status: No, hits={>-4.9}"},
                                    f.ListView2.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text).ToArray())
                       ' The saved file must still begin with its old text, so decoding and then
                       ' encoding each rule must give back the same keys.
                       SaveSettings(f.ListView2)
                   End Sub)
        Assert.StartsWith(before, File.ReadAllText(IniFile))
    End Sub

    <Fact>
    Public Sub SorterComparesTheColumnWithoutCaseInItsOrder()
        Dim a As New ListViewItem({"x", "apple"})
        Dim b As New ListViewItem({"y", "Banana"})
        Dim sorter As New ListViewColumnSorter With {.SortColumn = 1}
        ' With Order left at None, Compare gives 0 even for different text.
        Assert.Equal(0, sorter.Compare(a, b))
        sorter.Order = SortOrder.Ascending
        Assert.True(sorter.Compare(a, b) < 0)
        ' "apple" and "APPLE" compare as equal, because case is ignored.
        Assert.Equal(0, sorter.Compare(a, New ListViewItem({"z", "APPLE"})))
        sorter.Order = SortOrder.Descending
        ' Descending negates the ascending result, so the same pair now compares above 0.
        Assert.True(sorter.Compare(a, b) > 0)
    End Sub

End Class
