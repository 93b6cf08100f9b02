' Stand-in part: the SQL dialect that ADO's "adsDSOobject" (Active Directory) and
' "ExOLEDB.DataSource" (Exchange store) providers take, as far as the program sends it:
' SELECT columns FROM 'root' | scope('shallow traversal of "URL"') [WHERE ...] [ORDER BY column [ASC|DESC]].
' The WHERE evaluator is shared by the directory and the store stand-ins.
Namespace Stubs

    Public Class SqlQuery
        Public Columns As New List(Of String)
        Public Source As String = ""
        Public OrderBy As String = ""
        Public Descending As Boolean
        Private whereTokens As New List(Of String)
        Private pos As Integer

        ''' <summary>Splits into tokens: 'strings' (kept with their quotes), "names" (unquoted),
        ''' punctuation and bare words.</summary>
        Private Shared Function Tokenize(ByVal sql As String) As List(Of String)
            Dim tokens As New List(Of String)
            Dim i As Integer = 0
            While i < sql.Length
                Dim c As Char = sql(i)
                If Char.IsWhiteSpace(c) Then
                    i += 1
                ElseIf c = "'"c Then
                    Dim sb As New Text.StringBuilder("'")
                    i += 1
                    While i < sql.Length
                        If sql(i) = "'"c Then
                            If i + 1 < sql.Length AndAlso sql(i + 1) = "'"c Then
                                sb.Append("'"c)
                                i += 2
                                Continue While
                            End If
                            Exit While
                        End If
                        sb.Append(sql(i))
                        i += 1
                    End While
                    If i >= sql.Length Then Throw New ArgumentException("Unterminated string in SQL: " & sql)
                    i += 1
                    tokens.Add(sb.ToString())
                ElseIf c = """"c Then
                    Dim j As Integer = sql.IndexOf(""""c, i + 1)
                    If j < 0 Then Throw New ArgumentException("Unterminated name in SQL: " & sql)
                    tokens.Add(sql.Substring(i + 1, j - i - 1))
                    i = j + 1
                ElseIf "(),".IndexOf(c) >= 0 Then
                    tokens.Add(c.ToString())
                    i += 1
                ElseIf "=<>!".IndexOf(c) >= 0 Then
                    Dim j As Integer = i
                    While j < sql.Length AndAlso "=<>!".IndexOf(sql(j)) >= 0
                        j += 1
                    End While
                    tokens.Add(sql.Substring(i, j - i))
                    i = j
                Else
                    Dim j As Integer = i
                    While j < sql.Length AndAlso Not Char.IsWhiteSpace(sql(j)) AndAlso "(),='""<>!".IndexOf(sql(j)) < 0
                        j += 1
                    End While
                    tokens.Add(sql.Substring(i, j - i))
                    i = j
                End If
            End While
            Return tokens
        End Function

        Private Shared Function IsWord(ByVal token As String, ByVal word As String) As Boolean
            Return String.Equals(token, word, StringComparison.OrdinalIgnoreCase)
        End Function

        Public Shared Function Parse(ByVal sql As String) As SqlQuery
            Dim q As New SqlQuery
            Dim t As List(Of String) = Tokenize(sql)
            Dim i As Integer = 0
            If t.Count = 0 OrElse Not IsWord(t(0), "SELECT") Then Throw New ArgumentException("SQL must begin with SELECT: " & sql)
            i = 1
            While i < t.Count AndAlso Not IsWord(t(i), "FROM")
                If t(i) <> "," Then q.Columns.Add(t(i))
                i += 1
            End While
            If i >= t.Count Then Throw New ArgumentException("SQL has no FROM: " & sql)
            i += 1
            If i < t.Count AndAlso IsWord(t(i), "scope") Then
                ' scope ( 'shallow traversal of "URL"' )
                If i + 3 >= t.Count OrElse t(i + 1) <> "(" OrElse t(i + 3) <> ")" Then Throw New ArgumentException("Bad scope in SQL: " & sql)
                ' The scope text before the quoted URL is dropped, so a deep traversal scope gives
                ' the same Source as a shallow one. The store provider searches subfolders as well
                ' for a deep traversal.
                Dim s As String = t(i + 2).Substring(1)
                Dim a As Integer = s.IndexOf(""""c)
                Dim b As Integer = s.LastIndexOf(""""c)
                q.Source = If(a >= 0 AndAlso b > a, s.Substring(a + 1, b - a - 1), s)
                i += 4
            ElseIf i < t.Count Then
                q.Source = If(t(i).StartsWith("'"), t(i).Substring(1), t(i))
                i += 1
            End If
            If i < t.Count AndAlso IsWord(t(i), "WHERE") Then
                i += 1
                While i < t.Count AndAlso Not (IsWord(t(i), "ORDER") AndAlso i + 1 < t.Count AndAlso IsWord(t(i + 1), "BY"))
                    q.whereTokens.Add(t(i))
                    i += 1
                End While
            End If
            If i + 2 < t.Count AndAlso IsWord(t(i), "ORDER") Then
                q.OrderBy = t(i + 2)
                q.Descending = i + 3 < t.Count AndAlso IsWord(t(i + 3), "DESC")
            End If
            Return q
        End Function

        ''' <summary>True when the entry whose attribute values getValues gives passes the WHERE
        ''' clause (always, when there is none).</summary>
        Public Function Matches(ByVal getValues As Func(Of String, IList(Of String))) As Boolean
            If whereTokens.Count = 0 Then Return True
            pos = 0
            Dim result As Boolean = ParseOr(getValues)
            If pos <> whereTokens.Count Then Throw New ArgumentException("Unexpected '" & whereTokens(pos) & "' in WHERE")
            Return result
        End Function

        Private Function NextToken() As String
            If pos >= whereTokens.Count Then Throw New ArgumentException("WHERE clause ends too soon")
            pos += 1
            Return whereTokens(pos - 1)
        End Function

        Private Function PeekWord(ByVal word As String) As Boolean
            Return pos < whereTokens.Count AndAlso IsWord(whereTokens(pos), word)
        End Function

        Private Function ParseOr(ByVal getValues As Func(Of String, IList(Of String))) As Boolean
            Dim result As Boolean = ParseAnd(getValues)
            While PeekWord("OR")
                pos += 1
                Dim other As Boolean = ParseAnd(getValues)
                result = result Or other
            End While
            Return result
        End Function

        Private Function ParseAnd(ByVal getValues As Func(Of String, IList(Of String))) As Boolean
            Dim result As Boolean = ParseNot(getValues)
            While PeekWord("AND")
                pos += 1
                Dim other As Boolean = ParseNot(getValues)
                result = result And other
            End While
            Return result
        End Function

        Private Function ParseNot(ByVal getValues As Func(Of String, IList(Of String))) As Boolean
            If PeekWord("NOT") Then
                pos += 1
                Return Not ParseNot(getValues)
            End If
            If PeekWord("(") Then
                pos += 1
                Dim result As Boolean = ParseOr(getValues)
                If NextToken() <> ")" Then Throw New ArgumentException("Missing ) in WHERE")
                Return result
            End If
            Dim name As String = NextToken()
            Dim op As String = NextToken()
            Dim literal As String = NextToken()
            If literal.StartsWith("'") Then literal = literal.Substring(1)
            Dim found As Boolean = Compare(getValues(name), literal)
            ' Only =, <> and != are evaluated here, and any other operator throws, although the
            ' providers accept comparisons such as >= or <. Unquoted literals such as true are
            ' matched as text rather than as typed values.
            Select Case op
                Case "="
                    Return found
                Case "<>", "!="
                    Return Not found
            End Select
            Throw New ArgumentException("Operator '" & op & "' is not supported in WHERE")
        End Function

        ''' <summary>'*' alone: the attribute is there. Otherwise any value matches, without regard
        ''' to case, with '*' inside the literal standing for any text.</summary>
        Private Shared Function Compare(ByVal values As IList(Of String), ByVal literal As String) As Boolean
            If values Is Nothing OrElse values.Count = 0 Then Return False
            If literal = "*" Then Return True
            Dim pattern As String = "^" & Text.RegularExpressions.Regex.Escape(literal).Replace("\*", ".*") & "$"
            For Each v As String In values
                If Text.RegularExpressions.Regex.IsMatch(v, pattern, Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Singleline) Then Return True
            Next
            Return False
        End Function
    End Class

End Namespace
