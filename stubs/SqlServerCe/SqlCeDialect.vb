' Part of the stand-in for SQL Server Compact (System.Data.SqlServerCe): rewrites the Compact SQL
' the add-in writes into SQLite's dialect, and its parameter values into ones SQLite stores.
Imports System.Text.RegularExpressions

Namespace System.Data.SqlServerCe

    Friend Module SqlCeDialect

        ' Blanks, N'...' or '...' literals, [names], "names", words (with @ for parameters), or one sign.
        Private ReadOnly TokenPattern As New Regex("\s+|[Nn]?'(?:[^']|'')*'|\[[^\]]*\]|""[^""]*""|[@#$\w]+|.", RegexOptions.Singleline)

        ''' <summary>
        ''' Returns the text for SQLite and fills values with what its placeholders @p0, @p1... take.
        ''' - "@name" takes the parameter of that name (case, and an "@" left off the parameter's name,
        '''   do not matter); "?" takes the next parameter in the order they were added;
        ''' - N'text' becomes 'text';
        ''' - SELECT TOP n ... becomes SELECT ... LIMIT n;
        ''' - DELETE table becomes DELETE FROM table;
        ''' - "+" beside a string literal becomes "||": Compact joins strings with "+".
        ''' Literals, [names] and the rest are copied as they are; SQLite takes [names] itself.
        ''' </summary>
        Function ToSqlite(sql As String, given As SqlCeParameterCollection, values As List(Of Object)) As String
            Dim tokens As New List(Of String)
            For Each m As Match In TokenPattern.Matches(sql)
                tokens.Add(m.Value)
            Next
            Dim result As New Text.StringBuilder
            Dim limit As String = ""
            Dim positional As Integer = 0
            Dim i As Integer = 0
            While i < tokens.Count
                Dim t = tokens(i)
                If t = "?" OrElse t.StartsWith("@") Then
                    Dim p As SqlCeParameter
                    If t = "?" Then
                        If positional >= given.Items.Count Then Throw New SqlCeException("No parameter was given for placeholder " & (positional + 1) & ".", Nothing)
                        p = given.Items(positional)
                        positional += 1
                    Else
                        p = Find(given, t)
                    End If
                    result.Append("@p" & values.Count)
                    values.Add(ToDbValue(p.Value))
                ElseIf IsLiteral(t) AndAlso t(0) <> "'"c Then
                    result.Append(t.Substring(1))
                ElseIf Same(t, "TOP") AndAlso Same(Previous(tokens, i), "SELECT") Then
                    i = NextIndex(tokens, i)
                    limit = " LIMIT " & tokens(i)
                ElseIf Same(t, "DELETE") AndAlso Not Same(tokens(NextIndex(tokens, i)), "FROM") Then
                    result.Append(t & " FROM")
                ElseIf t = "+" AndAlso (IsLiteral(Previous(tokens, i)) OrElse IsLiteral(tokens(NextIndex(tokens, i)))) Then
                    result.Append("||")
                Else
                    result.Append(t)
                End If
                i += 1
            End While
            Return result.ToString() & limit
        End Function

        ''' <summary>Nothing is stored as NULL and a Guid as its text; other values go as they are.</summary>
        Function ToDbValue(value As Object) As Object
            If value Is Nothing Then Return DBNull.Value
            If TypeOf value Is Guid Then Return value.ToString()
            Return value
        End Function

        Private Function Find(given As SqlCeParameterCollection, name As String) As SqlCeParameter
            For Each p In given.Items
                If String.Equals(p.ParameterName.TrimStart("@"c), name.Substring(1), StringComparison.OrdinalIgnoreCase) Then Return p
            Next
            Throw New SqlCeException("The parameter " & name & " was not given.", Nothing)
        End Function

        Private Function IsLiteral(t As String) As Boolean
            Return t.StartsWith("'") OrElse (t.Length > 1 AndAlso "Nn".Contains(t(0)) AndAlso t(1) = "'"c)
        End Function

        Private Function Same(t As String, word As String) As Boolean
            Return String.Equals(t, word, StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>The token before index i that is not blank, or "".</summary>
        Private Function Previous(tokens As List(Of String), i As Integer) As String
            For j = i - 1 To 0 Step -1
                If tokens(j).Trim() <> "" Then Return tokens(j)
            Next
            Return ""
        End Function

        ''' <summary>The index of the next token after i that is not blank; a final "" is added when there is none.</summary>
        Private Function NextIndex(tokens As List(Of String), i As Integer) As Integer
            For j = i + 1 To tokens.Count - 1
                If tokens(j).Trim() <> "" Then Return j
            Next
            tokens.Add("")
            Return tokens.Count - 1
        End Function

    End Module

End Namespace
