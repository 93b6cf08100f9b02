' Stand-in for the Exchange store as ADO's "ExOLEDB.DataSource" provider reaches it: a folder tree
' under the directory that the environment variable STUB_STORE_ROOT names,
' <root>/<domain>/MBX/<mailbox>/... A folder is a directory, an item a file, and the properties
' that callers set are kept beside it in "<name>.properties" (one "name<TAB>value" a line).
' These URLs reach the same mailbox, names matched without regard to case:
'   file://./backofficestorage/<domain>/MBX/<mailbox>/...
'   http(s)://<host>/exadmin/<domain>/mbx/<mailbox>/...
'   http(s)://<host>/exchange/<mailbox>/...   (the domain is the host name after its first dot)
Namespace Stubs

    Public Class Store
        Public Const PropertiesSuffix As String = ".properties"
        Public Const PROP_SUBJECT As String = "http://schemas.microsoft.com/mapi/proptag/0x0037001E"
        Public Const PROP_HEADERS As String = "http://schemas.microsoft.com/mapi/proptag/0x007D001E"
        Public Const PROP_SCL As String = "http://schemas.microsoft.com/mapi/proptag/0x40760003"
        Public Const PROP_FROMEMAIL As String = "urn:schemas:httpmail:fromemail"
        Public Const PROP_INBOX As String = "urn:schemas:httpmail:inbox"
        Public Const PROP_PERMANENTURL As String = "http://schemas.microsoft.com/exchange/permanenturl"

        ''' <summary>A URL taken apart: the URL up to the mailbox as it was given, the mailbox's
        ''' folder and the physical path that the whole URL reaches.</summary>
        Public Class Location
            Public Url As String
            Public MailboxUrl As String
            Public MailboxPath As String
            Public FilePrefix As String
            Public Segments As New List(Of String)
            Public Path As String

            Public ReadOnly Property FileUrl As String
                Get
                    Return FilePrefix & String.Concat(Segments.Select(Function(s) "/" & s))
                End Get
            End Property
        End Class

        Private Shared Function NoMailbox(ByVal url As String) As Exception
            Return New Runtime.InteropServices.COMException("The URL reaches no mailbox: " & url, &H80040E37)
        End Function

        ''' <summary>The entry of folder parent named name without regard to case, else the name as
        ''' it is.</summary>
        Private Shared Function Child(ByVal parent As String, ByVal name As String) As String
            If IO.Directory.Exists(parent) Then
                For Each entry As String In IO.Directory.GetFileSystemEntries(parent)
                    If String.Equals(IO.Path.GetFileName(entry), name, StringComparison.OrdinalIgnoreCase) Then Return entry
                Next
            End If
            Return IO.Path.Combine(parent, name)
        End Function

        Public Shared Function Resolve(ByVal url As String) As Location
            Dim loc As New Location
            loc.Url = url.TrimEnd("/"c)
            Dim schemeEnd As Integer = loc.Url.IndexOf(":"c)
            If schemeEnd < 0 Then Throw NoMailbox(url)
            Dim scheme As String = loc.Url.Substring(0, schemeEnd).ToLowerInvariant()
            Dim segs As String() = loc.Url.Substring(schemeEnd + 1).Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim domain, mailbox As String
            Dim restStart As Integer
            If scheme = "file" AndAlso segs.Length >= 5 AndAlso segs(0) = "." AndAlso String.Equals(segs(1), "backofficestorage", StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(segs(3), "MBX", StringComparison.OrdinalIgnoreCase) Then
                domain = segs(2) : mailbox = segs(4) : restStart = 5
            ElseIf (scheme = "http" OrElse scheme = "https") AndAlso segs.Length >= 5 AndAlso String.Equals(segs(1), "exadmin", StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(segs(3), "mbx", StringComparison.OrdinalIgnoreCase) Then
                domain = segs(2) : mailbox = segs(4) : restStart = 5
            ElseIf (scheme = "http" OrElse scheme = "https") AndAlso segs.Length >= 3 AndAlso String.Equals(segs(1), "exchange", StringComparison.OrdinalIgnoreCase) AndAlso segs(0).Contains(".") Then
                domain = segs(0).Substring(segs(0).IndexOf("."c) + 1) : mailbox = segs(2) : restStart = 3
            Else
                Throw NoMailbox(url)
            End If
            Dim root As String = Environment.GetEnvironmentVariable("STUB_STORE_ROOT")
            If String.IsNullOrEmpty(root) Then Throw NoMailbox(url)
            loc.MailboxPath = Child(Child(Child(root, domain), "MBX"), mailbox)
            If Not IO.Directory.Exists(loc.MailboxPath) Then Throw NoMailbox(url)
            loc.FilePrefix = "file://./backofficestorage/" & IO.Path.GetFileName(IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(loc.MailboxPath))) & "/MBX/" & IO.Path.GetFileName(loc.MailboxPath)
            loc.MailboxUrl = loc.Url.Substring(0, schemeEnd + 1) & "//" & String.Join("/", segs, 0, restStart)
            loc.Path = loc.MailboxPath
            For i As Integer = restStart To segs.Length - 1
                loc.Path = Child(loc.Path, segs(i))
                loc.Segments.Add(IO.Path.GetFileName(loc.Path))
            Next
            Return loc
        End Function

        Public Shared Function Exists(ByVal loc As Location) As Boolean
            Return IO.Directory.Exists(loc.Path) OrElse IO.File.Exists(loc.Path)
        End Function

        ''' <summary>The URLs of a folder's direct children, in the scheme the folder was named
        ''' with.</summary>
        Public Shared Function Children(ByVal folderUrl As String) As List(Of String)
            Dim loc As Location = Resolve(folderUrl)
            If Not IO.Directory.Exists(loc.Path) Then Throw New Runtime.InteropServices.COMException("No such folder: " & folderUrl, &H80040E19)
            Dim result As New List(Of String)
            For Each entry As String In IO.Directory.GetFileSystemEntries(loc.Path).OrderBy(Function(e) e, StringComparer.Ordinal)
                If entry.EndsWith(PropertiesSuffix) Then Continue For
                result.Add(loc.Url & "/" & IO.Path.GetFileName(entry))
            Next
            Return result
        End Function

        ''' <summary>What a caller has set and updated, as kept beside the item.</summary>
        Public Shared Function StoredProperties(ByVal path As String) As Dictionary(Of String, Object)
            ' Every stored value comes back as a string, whatever type it was saved with, so a
            ' number or Boolean set by a caller reads back as text. The store keeps each
            ' property's type. A value that holds a line break does not survive the round trip
            ' through SaveProperties.
            Dim props As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            If IO.File.Exists(path & PropertiesSuffix) Then
                For Each line As String In IO.File.ReadAllLines(path & PropertiesSuffix)
                    Dim tab As Integer = line.IndexOf(vbTab)
                    If tab > 0 Then props(line.Substring(0, tab)) = line.Substring(tab + 1)
                Next
            End If
            Return props
        End Function

        Public Shared Sub SaveProperties(ByVal path As String, ByVal props As Dictionary(Of String, Object))
            Dim lines As New List(Of String)
            For Each p As KeyValuePair(Of String, Object) In props
                lines.Add(p.Key & vbTab & Convert.ToString(p.Value, Globalization.CultureInfo.InvariantCulture))
            Next
            IO.File.WriteAllLines(path & PropertiesSuffix, lines)
        End Sub

        ''' <summary>All properties of an item or folder: those derived from it (its name, whether it
        ''' is a folder, a mailbox's inbox URL, a folder's permanent URL, and what a message's own
        ''' text says), then the stored ones.</summary>
        Public Shared Function Properties(ByVal loc As Location) As Dictionary(Of String, Object)
            ' Apart from these few derived ones, properties that the store fills in itself, such
            ' as DAV:contentclass or DAV:ishidden, exist here only when a caller has stored them.
            Dim props As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            Dim isFolder As Boolean = IO.Directory.Exists(loc.Path)
            props("DAV:href") = loc.Url
            props("DAV:displayname") = IO.Path.GetFileName(loc.Path)
            props("DAV:isfolder") = isFolder
            If isFolder Then
                ' Here the permanent URL is an MD5 of the lowercased path below the store root,
                ' for example /example.local/mbx/alice/inbox. Renaming or moving a folder
                ' therefore changes it, unlike the store's permanent URL, which stays with the
                ' folder.
                Dim relative As String = loc.Path.Substring(IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(loc.MailboxPath))).Length).ToLowerInvariant()
                Using md5 As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
                    props(PROP_PERMANENTURL) = loc.MailboxUrl & "/-FlatUrlSpace-/" & BitConverter.ToString(md5.ComputeHash(Text.Encoding.UTF8.GetBytes(relative))).Replace("-", "")
                End Using
                If loc.Segments.Count = 0 Then
                    For Each d As String In IO.Directory.GetDirectories(loc.Path)
                        If String.Equals(IO.Path.GetFileName(d), "inbox", StringComparison.OrdinalIgnoreCase) Then props(PROP_INBOX) = loc.Url & "/" & IO.Path.GetFileName(d)
                    Next
                End If
            Else
                For Each p As KeyValuePair(Of String, Object) In MessageProperties(IO.File.ReadAllText(loc.Path))
                    props(p.Key) = p.Value
                Next
            End If
            For Each p As KeyValuePair(Of String, Object) In StoredProperties(loc.Path)
                props(p.Key) = p.Value
            Next
            Return props
        End Function

        ''' <summary>Subject, header block (CRLF lines), SCL (from X-MS-Exchange-Organization-SCL)
        ''' and the From address, read from a message's RFC 822 text.</summary>
        Public Shared Function MessageProperties(ByVal text As String) As Dictionary(Of String, Object)
            Dim props As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            Dim lines As String() = text.Replace(vbCrLf, vbLf).Split(ChrW(10))
            Dim headerLines As New List(Of String)
            For Each line As String In lines
                If line = "" Then Exit For
                headerLines.Add(line)
            Next
            If headerLines.Count = 0 Then Return props
            props(PROP_HEADERS) = String.Join(vbCrLf, headerLines) & vbCrLf
            Dim headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim lastName As String = Nothing
            For Each line As String In headerLines
                If (line.StartsWith(" ") OrElse line.StartsWith(vbTab)) AndAlso lastName IsNot Nothing Then
                    headers(lastName) &= " " & line.Trim()
                    Continue For
                End If
                Dim colon As Integer = line.IndexOf(":"c)
                If colon < 1 Then Continue For
                Dim name As String = line.Substring(0, colon).Trim()
                If headers.ContainsKey(name) Then
                    lastName = Nothing
                Else
                    headers(name) = line.Substring(colon + 1).Trim()
                    lastName = name
                End If
            Next
            ' Header values are taken raw, so RFC 2047 encoded words in Subject or From are not
            ' decoded, unlike the store's subject property.
            If headers.ContainsKey("Subject") Then props(PROP_SUBJECT) = headers("Subject")
            Dim scl As Integer
            If headers.ContainsKey("X-MS-Exchange-Organization-SCL") AndAlso Integer.TryParse(headers("X-MS-Exchange-Organization-SCL"), scl) Then props(PROP_SCL) = scl
            If headers.ContainsKey("From") Then
                Dim from As String = headers("From")
                Dim lt As Integer = from.LastIndexOf("<"c)
                Dim gt As Integer = from.LastIndexOf(">"c)
                If lt >= 0 AndAlso gt > lt Then from = from.Substring(lt + 1, gt - lt - 1)
                props(PROP_FROMEMAIL) = from.Trim()
            End If
            Return props
        End Function

        Public Shared Sub Delete(ByVal path As String)
            If IO.Directory.Exists(path) Then
                IO.Directory.Delete(path, True)
            ElseIf IO.File.Exists(path) Then
                IO.File.Delete(path)
            Else
                Throw New Runtime.InteropServices.COMException("No such item: " & path, &H80040E19)
            End If
            If IO.File.Exists(path & PropertiesSuffix) Then IO.File.Delete(path & PropertiesSuffix)
        End Sub

        Public Shared Sub Move(ByVal source As String, ByVal destination As String, ByVal overwrite As Boolean)
            If IO.File.Exists(destination) OrElse IO.Directory.Exists(destination) Then
                If Not overwrite Then Throw New Runtime.InteropServices.COMException("The destination exists: " & destination, &H80040E98)
                Delete(destination)
            End If
            If IO.Directory.Exists(source) Then
                IO.Directory.Move(source, destination)
            Else
                IO.File.Move(source, destination)
            End If
            If IO.File.Exists(source & PropertiesSuffix) Then IO.File.Move(source & PropertiesSuffix, destination & PropertiesSuffix)
        End Sub
    End Class

End Namespace
