' Stand-in for ADO (Interop.adodb) as the setup program and the event sink call it. Provider
' "adsDSOobject" answers from the directory file (Directory.vb), provider "ExOLEDB.DataSource"
' from the store folder (Store.vb). Only the members that the program calls are here.
Imports System.Runtime.InteropServices
Imports Stubs

Namespace Interop.adodb

    Public Enum ConnectModeEnum
        adModeUnknown = 0
        adModeRead = 1
        adModeReadWrite = 3
    End Enum

    Public Enum RecordCreateOptionsEnum
        adFailIfNotExists = -1
        adCreateCollection = 8192
        adCreateOverwrite = 67108864
    End Enum

    Public Enum RecordOpenOptionsEnum
        adOpenRecordUnspecified = -1
        adDelayFetchFields = 32768
    End Enum

    Public Enum MoveRecordOptionsEnum
        adMoveUnspecified = -1
        adMoveOverWrite = 1
    End Enum

    Friend Module Errors
        Public Function Closed() As Exception
            Return New COMException("Operation is not allowed when the object is closed.", &H800A0E78)
        End Function
    End Module

    <ProgId("ADODB.Connection")>
    Public Class Connection
        Public Property Provider As String = ""
        Public Property ConnectionString As String = ""
        Private mState As Integer
        Friend Entries As List(Of Dictionary(Of String, List(Of String)))

        Public ReadOnly Property State As Integer
            Get
                Return mState
            End Get
        End Property

        Friend ReadOnly Property IsDirectory As Boolean
            Get
                Return String.Equals(Provider, "adsDSOobject", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        ''' <summary>
        ''' This stub ignores UserID, Password and Options; ADO passes them on to the provider when
        ''' it opens the connection.
        ''' </summary>
        Public Sub Open(Optional ByVal ConnectionString As String = "", Optional ByVal UserID As String = "", Optional ByVal Password As String = "", Optional ByVal Options As Integer = -1)
            If ConnectionString = "" Then ConnectionString = Me.ConnectionString
            If IsDirectory Then
                Dim file As String = Environment.GetEnvironmentVariable("STUB_DIRECTORY_LDIF")
                If String.IsNullOrEmpty(file) OrElse Not IO.File.Exists(file) Then Throw New COMException("Table does not exist (no directory file in STUB_DIRECTORY_LDIF).", &H80040E37)
                Entries = DirectoryFile.Load(file)
            ElseIf String.Equals(Provider, "ExOLEDB.DataSource", StringComparison.OrdinalIgnoreCase) Then
                Store.Resolve(ConnectionString)
            Else
                Throw New COMException("Provider cannot be found: " & Provider, &H800A0E7A)
            End If
            mState = 1
        End Sub

        Public Sub Close()
            If mState = 0 Then Throw Closed()
            mState = 0
        End Sub

        Public Function BeginTrans() As Integer
            Return 1
        End Function

        ''' <summary>
        ''' CommitTrans and RollbackTrans do nothing in this stub, and BeginTrans always returns 1,
        ''' so a rollback does not undo changes already written to the store; ADO undoes the
        ''' transaction's work on providers that support transactions.
        ''' </summary>
        Public Sub CommitTrans()
        End Sub

        Public Sub RollbackTrans()
        End Sub
    End Class

    Public Class [Property]
        Public Property Value As Object
    End Class

    Public Class Properties
        Private items As New Dictionary(Of String, [Property])(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(ByVal name As String) As [Property]
            Get
                ' An unknown property name is added here with a Nothing value, unlike ADO, which
                ' fails for a name the provider does not support; Execute below never reads these
                ' properties.
                If Not items.ContainsKey(name) Then items(name) = New [Property]
                Return items(name)
            End Get
        End Property
    End Class

    <ProgId("ADODB.Command")>
    Public Class Command
        Public Property ActiveConnection As Object
        Public Property CommandText As String = ""
        Public ReadOnly Property Properties As New Properties

        Public Function Execute() As Recordset
            Dim cn As Connection = CType(ActiveConnection, Connection)
            If cn Is Nothing OrElse cn.State = 0 Then Throw Closed()
            Dim rs As New Recordset
            rs.Load(DirectoryFile.Query(cn.Entries, CommandText))
            Return rs
        End Function
    End Class

    Public Class Field
        Private owner As Fields
        Private name As String

        Friend Sub New(ByVal owner As Fields, ByVal name As String)
            Me.owner = owner
            Me.name = name
        End Sub

        Public Property Value As Object
            Get
                If owner.Values.ContainsKey(name) Then Return owner.Values(name)
                Return DBNull.Value
            End Get
            Set(ByVal v As Object)
                owner.Values(name) = v
                owner.Changed(name) = v
            End Set
        End Property
    End Class

    Public Class Fields
        Friend Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Friend Changed As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Friend Path As String

        Default Public ReadOnly Property Item(ByVal name As String) As Field
            Get
                ' A name not in the record gives a field whose Value is DBNull in this stub, where
                ' ADO fails with an item-not-found error.
                Return New Field(Me, name)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Values.Count
            End Get
        End Property

        ''' <summary>Keeps the values set since the record was opened beside the item.</summary>
        Public Sub Update()
            If Path Is Nothing Then Throw Closed()
            Dim stored As Dictionary(Of String, Object) = Store.StoredProperties(Path)
            For Each p As KeyValuePair(Of String, Object) In Changed
                stored(p.Key) = p.Value
            Next
            Store.SaveProperties(Path, stored)
            Changed.Clear()
        End Sub
    End Class

    <ProgId("ADODB.Recordset")>
    Public Class Recordset
        Private rows As New List(Of Dictionary(Of String, Object))
        Private index As Integer
        Private mState As Integer
        Public ReadOnly Property Fields As New Fields

        Friend Sub Load(ByVal result As List(Of Dictionary(Of String, Object)))
            rows = result
            index = 0
            mState = 1
            If rows.Count > 0 Then Fields.Values = rows(0)
        End Sub

        ''' <summary>A store query: the direct children of the scope's folder that pass the WHERE
        ''' clause, with the selected properties.</summary>
        Public Sub Open(ByVal Source As Object, Optional ByVal ActiveConnection As Object = Nothing)
            ' ActiveConnection is ignored here; the store folder comes from the query's FROM
            ' clause alone.
            Dim q As SqlQuery = SqlQuery.Parse(CStr(Source))
            Dim result As New List(Of Dictionary(Of String, Object))
            For Each url As String In Store.Children(q.Source)
                Dim props As Dictionary(Of String, Object) = Store.Properties(Store.Resolve(url))
                Dim getValues As Func(Of String, IList(Of String)) = Function(n) If(props.ContainsKey(n), New List(Of String) From {Convert.ToString(props(n), Globalization.CultureInfo.InvariantCulture)}, Nothing)
                If Not q.Matches(getValues) Then Continue For
                Dim row As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                For Each c As String In q.Columns
                    row(c) = If(props.ContainsKey(c), props(c), DBNull.Value)
                Next
                result.Add(row)
            Next
            Load(result)
        End Sub

        Public ReadOnly Property State As Integer
            Get
                Return mState
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return index >= rows.Count
            End Get
        End Property

        Public ReadOnly Property RecordCount As Integer
            Get
                ' RecordCount always gives the number of rows in this stub, while ADO gives -1 for
                ' cursors that cannot count.
                Return rows.Count
            End Get
        End Property

        Public Sub MoveNext()
            If EOF Then Throw New COMException("Either BOF or EOF is True.", &H800A0BCD)
            index += 1
            If Not EOF Then Fields.Values = rows(index)
        End Sub

        Public Sub Close()
            If mState = 0 Then Throw Closed()
            mState = 0
        End Sub
    End Class

    ''' <summary>A store item or folder opened by URL.</summary>
    <ProgId("ADODB.Record")>
    Public Class Record
        Private loc As Store.Location
        Public ReadOnly Property Fields As New Fields

        Public ReadOnly Property State As Integer
            Get
                Return If(loc Is Nothing, 0, 1)
            End Get
        End Property

        ''' <summary>
        ''' Mode, Options, UserName, Password and ActiveConnection are ignored in this stub; only
        ''' Source and CreateOptions choose what happens.
        ''' </summary>
        Public Sub Open(Optional ByVal Source As Object = "", Optional ByVal ActiveConnection As Object = Nothing, Optional ByVal Mode As ConnectModeEnum = ConnectModeEnum.adModeUnknown, Optional ByVal CreateOptions As RecordCreateOptionsEnum = RecordCreateOptionsEnum.adFailIfNotExists, Optional ByVal Options As RecordOpenOptionsEnum = RecordOpenOptionsEnum.adOpenRecordUnspecified, Optional ByVal UserName As String = "", Optional ByVal Password As String = "")
            If loc IsNot Nothing Then Throw New COMException("Operation is not allowed when the object is open.", &H800A0E79)
            Dim target As Store.Location = Store.Resolve(CStr(Source))
            Select Case CreateOptions
                Case RecordCreateOptionsEnum.adCreateCollection
                    If Store.Exists(target) Then Throw New COMException("The item exists already: " & CStr(Source), &H80040E98)
                    If Not IO.Directory.Exists(IO.Path.GetDirectoryName(target.Path)) Then Throw New COMException("No parent folder: " & CStr(Source), &H80040E19)
                    IO.Directory.CreateDirectory(target.Path)
                Case RecordCreateOptionsEnum.adCreateOverwrite
                    If Store.Exists(target) Then Store.Delete(target.Path)
                    IO.File.WriteAllText(target.Path, "")
                Case Else
                    If Not Store.Exists(target) Then Throw New COMException("Object or data matching the name could not be found: " & CStr(Source), &H80040E19)
            End Select
            Fields.Values = Store.Properties(target)
            Fields.Changed.Clear()
            Fields.Path = target.Path
            loc = target
        End Sub

        Public ReadOnly Property ParentURL As String
            Get
                If loc Is Nothing Then Throw Closed()
                Return loc.Url.Substring(0, loc.Url.LastIndexOf("/"c))
            End Get
        End Property

        Public Sub DeleteRecord(Optional ByVal Source As String = "", Optional ByVal Async As Boolean = False)
            If loc Is Nothing Then Throw Closed()
            Store.Delete(If(Source = "", loc.Path, Store.Resolve(Source).Path))
        End Sub

        Public Function MoveRecord(Optional ByVal Source As String = "", Optional ByVal Destination As String = "", Optional ByVal UserName As String = "", Optional ByVal Password As String = "", Optional ByVal Options As MoveRecordOptionsEnum = MoveRecordOptionsEnum.adMoveUnspecified, Optional ByVal Async As Boolean = False) As String
            If loc Is Nothing Then Throw Closed()
            Store.Move(If(Source = "", loc.Path, Store.Resolve(Source).Path), Store.Resolve(Destination).Path, Options = MoveRecordOptionsEnum.adMoveOverWrite)
            Return Destination
        End Function

        Public Sub Close()
            If loc Is Nothing Then Throw Closed()
            loc = Nothing
            Fields.Path = Nothing
            Fields.Values = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        End Sub
    End Class

End Namespace
