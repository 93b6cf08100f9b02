Imports System.IO
Imports System.Threading
Imports WindowsApplication1

''' <summary>
''' Lays out the stand-ins for a test (sample directory, an empty store with the sample
''' mailboxes, an empty COM+ catalog, no SpamMover.ini) and drives the setup program's windows.
''' </summary>
Public Module Harness
    Public Const Domain As String = "example.local"
    Public Const SystemMailbox As String = "SystemMailbox{8C7D5A43-1D2E-4B7F-9C11-3E5F6A7B8C9D}"
    Public ReadOnly BinDir As String = Path.GetDirectoryName(GetType(Harness).Assembly.Location)
    Public ReadOnly IniFile As String = Path.Combine(BinDir, "SpamMover.ini")
    Public StateDir As String

    Public Function MailboxDir(ByVal mailbox As String) As String
        Return Path.Combine(StateDir, "store", Domain, "MBX", mailbox)
    End Function

    Public Sub NewWorld(Optional ByVal ini As String = Nothing)
        StateDir = Path.Combine(Path.GetTempPath(), "spammover-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("COMPUTERNAME", "MAIL01")
        Environment.SetEnvironmentVariable("USERDNSDOMAIN", Domain)
        Environment.SetEnvironmentVariable("STUB_DIRECTORY_LDIF", Path.Combine(BinDir, "directory.ldif"))
        Environment.SetEnvironmentVariable("STUB_STORE_ROOT", Path.Combine(StateDir, "store"))
        Environment.SetEnvironmentVariable("STUB_COMPLUS_CATALOG", Path.Combine(StateDir, "catalog.xml"))
        Environment.SetEnvironmentVariable("STUB_BROWSER_LOG", Path.Combine(StateDir, "browser.log"))
        For Each mailbox As String In {"testuser", "alice", "bob"}
            Directory.CreateDirectory(Path.Combine(MailboxDir(mailbox), "Inbox"))
        Next
        Directory.CreateDirectory(Path.Combine(MailboxDir(SystemMailbox), "StoreEvents", "GlobalEvents"))
        File.Delete(IniFile)
        If ini IsNot Nothing Then File.WriteAllText(IniFile, ini)
    End Sub

    ''' <summary>Runs body on a thread of its own, so the program's default forms are new.</summary>
    Public Sub OnUiThread(ByVal body As Action)
        Dim failure As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    body()
                                Catch ex As Exception
                                    failure = ex
                                Finally
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        f.Dispose()
                                    Next
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        t.Join()
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    Public Sub PumpUntil(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 30)
        Dim limit As DateTime = DateTime.Now.AddSeconds(seconds)
        While Not condition()
            If DateTime.Now > limit Then Throw New TimeoutException("The window did not get there in time.")
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>Shows the main window as the program starts it and waits for its first
    ''' refresh.</summary>
    Public Function StartMainWindow() As InstAllForm
        Dim f As InstAllForm = WindowsApplication1.My.MyProject.Forms.InstAllForm
        f.Show()
        PumpUntil(Function() f.blnNotFirstTime AndAlso f.Cursor Is Cursors.Default)
        Return f
    End Function

    ''' <summary>Runs act, and answer once ready holds while act waits in a modal dialog.</summary>
    Public Sub WithDialog(ByVal act As Action, ByVal ready As Func(Of Boolean), ByVal answer As Action)
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   If ready() Then
                                       timer.Stop()
                                       answer()
                                   End If
                               End Sub
        ' A dialog still open after 20 seconds is closed, and the test fails.
        Dim stuck As Boolean = False
        Dim watchdog As New System.Windows.Forms.Timer With {.Interval = 20000}
        AddHandler watchdog.Tick, Sub()
                                      watchdog.Stop()
                                      stuck = True
                                      For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(o) o.Modal).ToList()
                                          f.Hide()
                                      Next
                                  End Sub
        timer.Start()
        watchdog.Start()
        act()
        timer.Dispose()
        watchdog.Dispose()
        If stuck Then Throw New TimeoutException("The dialog was left open.")
    End Sub

    ''' <summary>Selects the row and clicks it, as a user does.</summary>
    Public Sub ClickRow(ByVal lv As ListView, ByVal index As Integer)
        lv.Items(index).Selected = True
        lv.GetType().GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(lv, {EventArgs.Empty})
    End Sub

    ''' <summary>Answers the message box on screen with the button of that caption.</summary>
    Public Function AnswerMessageBox(ByVal caption As String) As Boolean
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            For Each b As Button In f.Controls.OfType(Of Button)()
                If b.Text.Replace("&", "") = caption Then
                    b.PerformClick()
                    Return True
                End If
            Next
        Next
        Return False
    End Function
End Module
