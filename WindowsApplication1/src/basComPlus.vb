Option Strict Off
Option Explicit On
''' <summary>
''' The COM+ application that hosts the event sink, through the COM+ catalog. Failures are listed
''' in the main window's error box.
''' </summary>
Module basComPlus

    Private Sub ReportError(ByVal appName As String)
        InstAllForm.txtErr.Text = "[" & Now() & "] COM+ " & appName & " - " & "ERROR: " & Err.Number & " " & Err.Description & vbCrLf & vbCrLf & InstAllForm.txtErr.Text
    End Sub

    ''' <summary>
    ''' The index of the application in the populated Applications collection, or -1.
    ''' </summary>
    Private Function FindComPlusApp(ByVal apps As Object, ByVal appName As String) As Integer
        Dim i As Integer
        FindComPlusApp = -1
        For i = 0 To apps.Count - 1
            If StrComp(apps.Item(i).Name, appName, CompareMethod.Text) = 0 Then
                FindComPlusApp = i
                Exit For
            End If
        Next
    End Function

    Public Function CheckComPlusAppExists(ByVal appName As String) As Boolean
        Dim apps As Object
        On Error GoTo cout
        CheckComPlusAppExists = False
        apps = CreateObject("COMAdmin.COMAdminCatalog").GetCollection("Applications")
        apps.Populate()
        CheckComPlusAppExists = FindComPlusApp(apps, appName) >= 0
        Exit Function
cout:
        ReportError(appName)
    End Function

    ''' <summary>
    ''' Creates the application, running as identity when one is given, and installs the event
    ''' sink's library from the program's folder into it.
    ''' </summary>
    Public Sub AddComPlusApp(ByVal appName As String, ByVal identity As String, ByVal password As String, ByVal priorityText As String)
        Dim catalog As Object
        Dim apps As Object
        Dim app As Object
        On Error GoTo cout
        catalog = CreateObject("COMAdmin.COMAdminCatalog")
        apps = catalog.GetCollection("Applications")
        apps.Populate()
        app = apps.Add()
        app.Value("Name") = appName
        If identity <> "" Then
            app.Value("Identity") = identity
            app.Value("Password") = password
        End If
        apps.SaveChanges()
        catalog.InstallComponent(appName, ThisApp.AppPath & "SpamMover.dll", "", "")
        Exit Sub
cout:
        ReportError(appName)
    End Sub

    Public Sub RemoveComPlusApp(ByVal appName As String)
        Dim apps As Object
        Dim i As Integer
        On Error GoTo cout
        apps = CreateObject("COMAdmin.COMAdminCatalog").GetCollection("Applications")
        apps.Populate()
        i = FindComPlusApp(apps, appName)
        If i >= 0 Then
            apps.Remove(i)
            apps.SaveChanges()
        End If
        Exit Sub
cout:
        ReportError(appName)
    End Sub

    ''' <summary>
    ''' Shuts the application down and starts it again, so it takes up the changed settings.
    ''' </summary>
    Public Sub RestartComPlusApp(ByVal appName As String)
        Dim catalog As Object
        On Error GoTo cout
        If CheckComPlusAppExists(appName) Then
            catalog = CreateObject("COMAdmin.COMAdminCatalog")
            catalog.ShutdownApplication(appName)
            catalog.StartApplication(appName)
        End If
        Exit Sub
cout:
        ReportError(appName)
    End Sub

End Module
