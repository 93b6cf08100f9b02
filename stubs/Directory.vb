' Stand-in for Active Directory as ADO's "adsDSOobject" provider reaches it: the entries are read
' from an LDIF file that the environment variable STUB_DIRECTORY_LDIF names.
Namespace Stubs

    Public Class DirectoryFile

        ''' <summary>Each entry maps an attribute name (any case) to its values; "dn" holds the
        ''' entry's name.</summary>
        Public Shared Function Load(ByVal path As String) As List(Of Dictionary(Of String, List(Of String)))
            Dim entries As New List(Of Dictionary(Of String, List(Of String)))
            Dim entry As Dictionary(Of String, List(Of String)) = Nothing
            Dim lines As New List(Of String)
            ' Join continuation lines (a leading space) to the line before them.
            For Each raw As String In IO.File.ReadAllLines(path)
                If raw.StartsWith(" ") AndAlso lines.Count > 0 Then
                    lines(lines.Count - 1) &= raw.Substring(1)
                Else
                    lines.Add(raw)
                End If
            Next
            For Each line As String In lines
                If line.Trim() = "" Then
                    entry = Nothing
                    Continue For
                End If
                If line.StartsWith("#") Then Continue For
                Dim colon As Integer = line.IndexOf(":"c)
                If colon < 1 Then Continue For
                Dim name As String = line.Substring(0, colon)
                Dim value As String
                If line.Length > colon + 1 AndAlso line(colon + 1) = ":"c Then
                    value = Text.Encoding.UTF8.GetString(Convert.FromBase64String(line.Substring(colon + 2).Trim()))
                Else
                    value = line.Substring(colon + 1).Trim()
                End If
                If entry Is Nothing Then
                    entry = New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
                    entries.Add(entry)
                End If
                If Not entry.ContainsKey(name) Then entry(name) = New List(Of String)
                entry(name).Add(value)
            Next
            Return entries
        End Function

        ''' <summary>Runs a directory query. FROM names the search root: the part after "GC://" or
        ''' "LDAP://" (and after a host name and "/") must end the entry's dn; an empty one means
        ''' the whole file.</summary>
        Public Shared Function Query(ByVal entries As List(Of Dictionary(Of String, List(Of String))), ByVal sql As String) As List(Of Dictionary(Of String, Object))
            Dim q As SqlQuery = SqlQuery.Parse(sql)
            Dim root As String = q.Source
            Dim scheme As Integer = root.IndexOf("://")
            If scheme >= 0 Then root = root.Substring(scheme + 3)
            If root.Contains("/") Then root = root.Substring(root.LastIndexOf("/"c) + 1)
            Dim found As New List(Of Dictionary(Of String, List(Of String)))
            For Each e As Dictionary(Of String, List(Of String)) In entries
                If root <> "" Then
                    If Not e.ContainsKey("dn") OrElse Not e("dn")(0).EndsWith(root, StringComparison.OrdinalIgnoreCase) Then Continue For
                End If
                Dim current = e
                If q.Matches(Function(n) If(current.ContainsKey(n), current(n), Nothing)) Then found.Add(e)
            Next
            If q.OrderBy <> "" Then
                Dim key As Func(Of Dictionary(Of String, List(Of String)), String) = Function(e) If(e.ContainsKey(q.OrderBy), e(q.OrderBy)(0), "")
                Dim sorted = found.OrderBy(key, StringComparer.OrdinalIgnoreCase).ToList()
                If q.Descending Then sorted.Reverse()
                found = sorted
            End If
            Dim rows As New List(Of Dictionary(Of String, Object))
            For Each e As Dictionary(Of String, List(Of String)) In found
                Dim row As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                For Each c As String In q.Columns
                    If Not e.ContainsKey(c) Then
                        row(c) = DBNull.Value
                    ElseIf e(c).Count = 1 Then
                        row(c) = e(c)(0)
                    Else
                        row(c) = e(c).ToArray()
                    End If
                Next
                rows.Add(row)
            Next
            Return rows
        End Function
    End Class

End Namespace
