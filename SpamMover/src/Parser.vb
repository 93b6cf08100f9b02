' Decides whether a string fits a pattern that can hold one numeric range in braces and the
' wildcard tokens {*} and {?}. The single function first turns the wildcard tokens into Like
' wildcards. If a brace group is left, it checks case-insensitively that the text starts with the
' pattern's part before the group, reads the number that follows, tests it against the group's
' exclusive bounds and compares the remaining text with the pattern's part after the group.
' Without a group the pattern is used only with Like, and with neither a group nor wildcards the
' result is False.
Option Strict Off
Option Explicit On

Module Parser
	
    ''' <summary>
    ''' Worked case: str "Score 7 points" with patrn "Score {&gt;5&lt;10} points" gives prefix
    ''' "Score", value 7, bounds 5 and 10 and rest "points", so 7 &gt; 5 and 7 &lt; 10 hold, the
    ''' rest matches and True is returned.
    ''' </summary>
    Function blnFuncParser(ByVal str As String, ByVal patrn As String, Optional ByRef sr As IO.StreamWriter = Nothing) As Boolean
        Dim blnIntervalMet As Boolean
		Dim blnNumericGroup, blnWildcards As Boolean
        Dim intOpenPos As Integer
        Dim strNumericProcessed, strNumericExpression As String
        Dim strFirstOperator, strSecondBound, strValue, strItem As String
        Dim strFirstBound, strSecondOperator As String
        Dim i, intLenNumericExpression As Integer
        Dim intRestCompare, intClosePos As Integer

        blnIntervalMet = False

        ' -1 stands for no match; a numeric group succeeds only when a later rest comparison sets
        ' this to 0.
        intRestCompare = -1

        str = Trim(str)
        patrn = Trim(patrn)

        blnNumericGroup = False
        ' The {?} token is replaced in both branches, so the flag is True when either token is
        ' present.
        blnWildcards = InStr(patrn, "{*}") <> 0

        'if wildcards have been specified, do a normal patterns match!
        If blnWildcards = True Then
            patrn = Replace(patrn, "{*}", "*")
            patrn = Replace(patrn, "{?}", "?")
        Else
            blnWildcards = InStr(patrn, "{?}") <> 0
            If blnWildcards = True Then
                patrn = Replace(patrn, "{?}", "?")
            End If
        End If
	
        ' The wildcard tokens are already gone here, so the first "{" found opens the numeric
        ' group; only that first group is evaluated.
        intOpenPos = InStr(1, patrn, "{", CompareMethod.Text)

        If intOpenPos > 0 Then
            intClosePos = InStr(intOpenPos, patrn, "}", CompareMethod.Text)
            If intClosePos > 0 Then
                blnNumericGroup = True
                ' The trimmed part before the brace is the literal prefix, and its length decides
                ' how many leading characters of str are compared with it.
                strNumericExpression = Trim(Left(patrn, intOpenPos - 1))
                intLenNumericExpression = Len(strNumericExpression)
                ' The prefix test is case-insensitive. On a mismatch intRestCompare stays -1 and
                ' the result is False.
                If StrComp(strNumericExpression, Left(str, intLenNumericExpression), CompareMethod.Text) = 0 Then
                    ' The group's content with spaces removed, e.g. ">5<10". A group reading "*",
                    ' such as "{ * }", jumps to the end with intRestCompare still -1, so the
                    ' result is False.
                    strNumericExpression = Replace(Trim(Mid(patrn, intOpenPos + 1, intClosePos - intOpenPos - 1)), " ", "")
                    If strNumericExpression = "*" Then
                        GoTo lblNoNumerics
                    End If
                    strNumericProcessed = Trim(Mid(str, intLenNumericExpression + 1))
                    strValue = strNumericProcessed

                    ' Digits, ".", "," and "-" form the number; the first other character ends it
                    ' and the trimmed remainder becomes the text compared with the pattern after
                    ' the brace. If the text starts with another character, strValue is empty and
                    ' Val reads 0.
                    For i = 1 To Len(strNumericProcessed)
                        strItem = Mid(strNumericProcessed, i, 1)
                        If Not IsNumeric(strItem) And Not strItem = "." And Not strItem = "," And Not strItem = "-" Then
                            strValue = Left(strNumericProcessed, i - 1)
                            strNumericProcessed = Trim(Mid(strNumericProcessed, i))
                            Exit For
                        End If
                    Next i
                    ' When the loop never stopped, the whole rest was the number, so nothing is
                    ' left to compare.
                    If StrComp(strValue, strNumericProcessed) = 0 Then
                        strNumericProcessed = ""
                    End If
                    ' Val reads only "." as the decimal point, so "1,5" becomes "1.5" and is read
                    ' as 1.5.
                    strValue = Replace(strValue, ",", ".")
                    ' With wildcards the rest only has to be Like the text after "}".
                    If blnWildcards AndAlso UCase(strNumericProcessed) Like UCase(Trim(Mid(patrn, intClosePos + 1))) Then strNumericProcessed = Trim(Mid(patrn, intClosePos + 1))
                    strNumericExpression = Replace(strNumericExpression, ",", ".")
                    strFirstOperator = Left(strNumericExpression, 1)
                    strSecondBound = ""
                    ' Only "<" or ">" is accepted as the first operator; any other leaves the
                    ' result False.
                    If strFirstOperator = "<" Or strFirstOperator = ">" Then
                        strFirstBound = Trim(Mid(strNumericExpression, 2))
                        strSecondOperator = ""
                        ' A second "<" or ">" splits the bounds, e.g. "5<10" becomes first bound
                        ' "5", second operator "<" and second bound "10".
                        For i = 1 To Len(strFirstBound)
                            strItem = Mid(strFirstBound, i, 1)
                            If strItem = "<" Or strItem = ">" Then
                                strSecondOperator = strItem
                                strSecondBound = Trim(Mid(strFirstBound, i + 1))
                                strFirstBound = Trim(Left(strFirstBound, i - 1))
                                Exit For
                            End If
                        Next i
                        ' The second bound is checked only when its operator is the opposite of
                        ' the first; with the same operator it is not tested.
                        If strFirstOperator = "<" Then
                            If Val(strValue) < Val(strFirstBound) Then
                                If strSecondOperator = ">" Then
                                    If Val(strValue) > Val(strSecondBound) Then
                                        intRestCompare = StrComp(strNumericProcessed, Trim(Mid(patrn, intClosePos + 1)), CompareMethod.Text)
                                    End If
                                Else
                                    intRestCompare = StrComp(strNumericProcessed, Trim(Mid(patrn, intClosePos + 1)), CompareMethod.Text)
                                End If
                            End If
                        Else
                            If Val(strValue) > Val(strFirstBound) Then
                                If strSecondOperator = "<" Then
                                    If Val(strValue) < Val(strSecondBound) Then
                                        intRestCompare = StrComp(strNumericProcessed, Trim(Mid(patrn, intClosePos + 1)), CompareMethod.Text)
                                    End If
                                Else
                                    intRestCompare = StrComp(strNumericProcessed, Trim(Mid(patrn, intClosePos + 1)), CompareMethod.Text)
                                End If
                            End If
                        End If

                    End If
                End If
            End If
        End If

' Reached both after the numeric checks and by the jump for a "*" group.
lblNoNumerics:
        If blnNumericGroup Then
            If intRestCompare = 0 Then
                If blnWildcards Then
                    ' UCase on both sides makes Like case-insensitive. The group stands for its
                    ' number as "*".
                    If UCase(str) Like UCase(Left(patrn, intOpenPos - 1) & "*" & Mid(patrn, intClosePos + 1)) Then
                        blnIntervalMet = True
                    End If
                Else
                    blnIntervalMet = True
                End If
            End If
        Else
            ' Without a numeric group, a pattern with no wildcard tokens leaves the result False,
            ' even when it equals str.
            If blnWildcards Then
                If UCase(str) Like UCase(patrn) Then
                    blnIntervalMet = True
                Else
                    blnIntervalMet = False
                End If
            End If
        End If

        blnFuncParser = blnIntervalMet
    End Function

End Module
