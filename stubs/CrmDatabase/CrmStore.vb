' Stands in for the data side of the CRM's SQL Server database: its tables, its stored procedures
' and the SQL text the add-in sends, kept in a SQLite file (Mono.Data.Sqlite).
'
' API (also used by reference from stubs/CloudService, over the same CRM data):
'   Dim store As New CrmDatabase.CrmStore("/path/crm.db")   ' creates the schema (Sql/Schema.sql) if the file is new
'   Dim r As CrmResult = store.RunProcedure("proc_EmailSearchForClient", New Dictionary(Of String, Object) From {{"@LastName", "Sm%"}, {"@EmpID", 1}})
'   r.DataSet.Tables(0) ...      every result set, in order (also r.Results, with the row counts)
'   r.ReturnValue                the procedure's RETURN value (0 when it sets none)
'   r.Values("@X")               the final value of every parameter and script variable (output parameters)
'   Dim t As CrmResult = store.RunSql("Select EmailID From tblClientActionsEmails Where EmailID = @ID", New Dictionary(Of String, Object) From {{"@ID", 5}})
'   store.HasProcedure("proc_Email")
' Parameter names are matched without regard to case, with or without the leading "@". A failing
' statement (or a script's @ERROR) throws CrmException; the whole call is rolled back.
'
' Procedure scripts (Sql/Procedures/<name>.sql, embedded in this assembly) are SQLite statements
' separated by ";", run in order with the call's parameters bound to their @names (a name the
' caller did not send is NULL). The convention for what T-SQL does with variables:
'   - a SELECT whose columns are all named "@..." returns no result set: it assigns those names,
'     for the statements that follow (a variable) and for the caller (an output parameter), from
'     its last row; no row leaves them as they were.
'   - "@RETURN" is the RETURN value, "@ERROR" (not NULL) stops the script with that message,
'     "@EXEC" is SQL text run there and then (T-SQL's EXEC of a built string).
'   - a column alias "Name::type" (type = int, bigint, bit, nvarchar, ntext, datetime,
'     uniqueidentifier, varbinary, image, decimal, money, float) gives an expression column its
'     SQL Server type; otherwise the type comes from the table column's declared type or the values.
'   - every other statement that returns columns is a result set; the rest give row counts.
' Given SQL text is run the same way after TranslateSql (dbo., N'..', GETDATE(), ISNULL()).
Imports System.Globalization
Imports System.Reflection
Imports Mono.Data.Sqlite

Namespace CrmDatabase

    Public Class CrmException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>One statement's outcome: a result set, or the row count of a statement without one.</summary>
    Public Class CrmStatementResult
        Public Table As DataTable
        Public RowCount As Integer
    End Class

    Public Class CrmResult
        Public ReadOnly Results As New List(Of CrmStatementResult)
        Public ReadOnly DataSet As New DataSet("CrmResult")
        Public ReadOnly Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public ReturnValue As Integer

        Public Function Value(name As String) As Object
            Dim v As Object = Nothing
            If Values.TryGetValue(CrmStore.ParamName(name), v) Then Return v
            Return DBNull.Value
        End Function
    End Class

    Public Class CrmStore
        Private ReadOnly m_Conn As SqliteConnection
        Private ReadOnly m_Procs As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly m_Lock As New Object
        Public ReadOnly DbFile As String

        Public Sub New(dbFile As String)
            Me.DbFile = Path.GetFullPath(dbFile)
            Dim isNew As Boolean = Not File.Exists(Me.DbFile) OrElse New FileInfo(Me.DbFile).Length = 0
            m_Conn = New SqliteConnection("Data Source=" & Me.DbFile & ";Version=3;BinaryGUID=False;Default Timeout=30")
            m_Conn.Open()
            Dim asm As Assembly = GetType(CrmStore).Assembly
            For Each res As String In asm.GetManifestResourceNames()
                If res.StartsWith("CrmDatabase.Procedures.") AndAlso res.EndsWith(".sql") Then
                    Dim name As String = res.Substring(23, res.Length - 27)
                    m_Procs(name) = ReadResource(res)
                End If
            Next
            If isNew Then
                Using cmd As New SqliteCommand(ReadResource("CrmDatabase.Schema.sql"), m_Conn)
                    cmd.ExecuteNonQuery()
                End Using
            End If
        End Sub

        Private Shared Function ReadResource(name As String) As String
            Using s As Stream = GetType(CrmStore).Assembly.GetManifestResourceStream(name)
                Using r As New StreamReader(s, Encoding.UTF8)
                    Return r.ReadToEnd()
                End Using
            End Using
        End Function

        ''' <summary>"[dbo].[proc_X]", "dbo.proc_X" and "proc_X" all name proc_X.</summary>
        Public Shared Function ProcName(name As String) As String
            Dim n As String = name.Replace("[", "").Replace("]", "").Trim()
            If n.Contains(".") Then n = n.Substring(n.LastIndexOf("."c) + 1)
            Return n
        End Function

        Public Shared Function ParamName(name As String) As String
            If name.StartsWith("@") Then Return name
            Return "@" & name
        End Function

        Public Function HasProcedure(name As String) As Boolean
            Return m_Procs.ContainsKey(ProcName(name))
        End Function

        Public ReadOnly Property ProcedureNames As ICollection(Of String)
            Get
                Return m_Procs.Keys
            End Get
        End Property

        Public Function RunProcedure(name As String, parameters As IDictionary(Of String, Object)) As CrmResult
            Dim script As String = Nothing
            If Not m_Procs.TryGetValue(ProcName(name), script) Then
                Throw New CrmException("Could not find stored procedure '" & ProcName(name) & "'.")
            End If
            Return Run(script, parameters)
        End Function

        Public Function RunSql(sql As String, parameters As IDictionary(Of String, Object)) As CrmResult
            Return Run(TranslateSql(sql), parameters)
        End Function

        ''' <summary>Only what SQLite does not take: the dbo. owner, N'' literals, GETDATE(), ISNULL().</summary>
        Public Shared Function TranslateSql(sql As String) As String
            Dim s As String = Text.RegularExpressions.Regex.Replace(sql, "(\[dbo\]|\bdbo)\.", "", Text.RegularExpressions.RegexOptions.IgnoreCase)
            s = Text.RegularExpressions.Regex.Replace(s, "\bN'", "'")
            s = Text.RegularExpressions.Regex.Replace(s, "\bGETDATE\(\s*\)", "datetime('now','localtime')", Text.RegularExpressions.RegexOptions.IgnoreCase)
            s = Text.RegularExpressions.Regex.Replace(s, "\bISNULL\(", "IFNULL(", Text.RegularExpressions.RegexOptions.IgnoreCase)
            Return s
        End Function

        Private Function Run(script As String, parameters As IDictionary(Of String, Object)) As CrmResult
            Dim result As New CrmResult
            If parameters IsNot Nothing Then
                For Each kv In parameters
                    result.Values(ParamName(kv.Key)) = If(kv.Value, DBNull.Value)
                Next
            End If
            SyncLock m_Lock
                Dim tx As SqliteTransaction = m_Conn.BeginTransaction()
                Try
                    For Each stmt As String In SplitStatements(script)
                        RunStatement(stmt, result)
                    Next
                    tx.Commit()
                Catch ex As Exception
                    tx.Rollback()
                    If TypeOf ex Is CrmException Then Throw
                    Throw New CrmException(ex.Message)
                End Try
            End SyncLock
            Return result
        End Function

        Private Sub RunStatement(stmt As String, result As CrmResult)
            Using cmd As New SqliteCommand(stmt, m_Conn)
                For Each name As String In FindParameters(stmt)
                    Dim v As Object = Nothing
                    If Not result.Values.TryGetValue(name, v) Then v = DBNull.Value
                    cmd.Parameters.Add(New SqliteParameter(name, ToSqlite(v)))
                Next
                Using rd As SqliteDataReader = cmd.ExecuteReader()
                    If rd.FieldCount = 0 Then
                        rd.Close()
                        Dim n As Integer = rd.RecordsAffected
                        If n < 0 Then
                            Using changes As New SqliteCommand("select changes()", m_Conn)
                                n = CInt(changes.ExecuteScalar())
                            End Using
                        End If
                        result.Results.Add(New CrmStatementResult With {.RowCount = n})
                        Return
                    End If
                    Dim names(rd.FieldCount - 1) As String, types(rd.FieldCount - 1) As String
                    Dim allVariables As Boolean = True
                    For i As Integer = 0 To rd.FieldCount - 1
                        names(i) = rd.GetName(i)
                        types(i) = ""
                        If names(i).Contains("::") Then
                            types(i) = names(i).Substring(names(i).IndexOf("::") + 2).Trim().ToLowerInvariant()
                            names(i) = names(i).Substring(0, names(i).IndexOf("::"))
                        Else
                            types(i) = DeclaredType(rd, i)
                        End If
                        If Not names(i).StartsWith("@") Then allVariables = False
                    Next
                    Dim rows As New List(Of Object())
                    While rd.Read()
                        Dim row(rd.FieldCount - 1) As Object
                        For i As Integer = 0 To rd.FieldCount - 1
                            row(i) = ReadRaw(rd, i)
                        Next
                        rows.Add(row)
                    End While
                    If allVariables Then
                        If rows.Count > 0 Then
                            Dim last = rows(rows.Count - 1)
                            For i As Integer = 0 To names.Length - 1
                                result.Values(names(i)) = last(i)
                            Next
                            Dim err As Object = Nothing
                            If result.Values.TryGetValue("@ERROR", err) AndAlso Not IsDBNull(err) Then Throw New CrmException(CStr(err))
                            Dim ret As Object = Nothing
                            If result.Values.TryGetValue("@RETURN", ret) AndAlso Not IsDBNull(ret) Then result.ReturnValue = CInt(ret)
                            Dim exec As Object = Nothing
                            If Array.IndexOf(names, "@EXEC") >= 0 AndAlso result.Values.TryGetValue("@EXEC", exec) AndAlso Not IsDBNull(exec) Then
                                result.Values("@EXEC") = DBNull.Value
                                For Each s As String In SplitStatements(CStr(exec))
                                    RunStatement(s, result)
                                Next
                            End If
                        End If
                        Return
                    End If
                    Dim table As New DataTable("Table" & If(result.DataSet.Tables.Count = 0, "", result.DataSet.Tables.Count.ToString))
                    For i As Integer = 0 To names.Length - 1
                        If types(i) = "" Then types(i) = TypeFromValues(rows, i)
                        Dim colName As String = names(i)
                        Dim n As Integer = 1
                        While table.Columns.Contains(colName)
                            colName = names(i) & n : n += 1
                        End While
                        table.Columns.Add(colName, ClrType(types(i))).ExtendedProperties("SqlType") = types(i)
                    Next
                    For Each row In rows
                        Dim values(row.Length - 1) As Object
                        For i As Integer = 0 To row.Length - 1
                            values(i) = ToClr(row(i), table.Columns(i).DataType)
                        Next
                        table.Rows.Add(values)
                    Next
                    table.AcceptChanges()
                    result.DataSet.Tables.Add(table)
                    result.Results.Add(New CrmStatementResult With {.Table = table, .RowCount = table.Rows.Count})
                End Using
            End Using
        End Sub

        Private Shared Function DeclaredType(rd As SqliteDataReader, i As Integer) As String
            Dim t As String = ""
            Try
                t = rd.GetDataTypeName(i)
            Catch
            End Try
            t = If(t, "").ToLowerInvariant()
            If t.Contains("(") Then t = t.Substring(0, t.IndexOf("(")).Trim()
            Select Case t
                Case "int", "bigint", "bit", "nvarchar", "varchar", "nchar", "char", "ntext", "text", "datetime", "date", "smalldatetime",
                     "uniqueidentifier", "varbinary", "image", "decimal", "money", "float", "smallint", "tinyint", "numeric", "real"
                    Return t
                Case "integer"
                    Return "bigint"
            End Select
            Return ""
        End Function

        Private Shared Function ReadRaw(rd As SqliteDataReader, i As Integer) As Object
            If rd.IsDBNull(i) Then Return DBNull.Value
            Try
                Return rd.GetValue(i)
            Catch
                Try
                    Return rd.GetString(i)
                Catch
                    Return DBNull.Value
                End Try
            End Try
        End Function

        Private Shared Function TypeFromValues(rows As List(Of Object()), i As Integer) As String
            Dim kind As String = ""
            For Each row In rows
                Dim v = row(i)
                If IsDBNull(v) Then Continue For
                If TypeOf v Is Long OrElse TypeOf v Is Integer Then
                    Dim l As Long = CLng(v)
                    If l > Integer.MaxValue OrElse l < Integer.MinValue Then Return "bigint"
                    If kind = "" Then kind = "int"
                ElseIf TypeOf v Is Double Then
                    Return "float"
                ElseIf TypeOf v Is Byte() Then
                    Return "varbinary"
                ElseIf TypeOf v Is DateTime Then
                    Return "datetime"
                ElseIf TypeOf v Is Boolean Then
                    Return "bit"
                ElseIf TypeOf v Is Guid Then
                    Return "uniqueidentifier"
                ElseIf TypeOf v Is Decimal Then
                    Return "decimal"
                Else
                    Return "nvarchar"
                End If
            Next
            Return If(kind = "", "nvarchar", kind)
        End Function

        Public Shared Function ClrType(sqlType As String) As Type
            Select Case sqlType
                Case "int", "smallint", "tinyint" : Return GetType(Integer)
                Case "bigint" : Return GetType(Long)
                Case "bit" : Return GetType(Boolean)
                Case "datetime", "date", "smalldatetime" : Return GetType(DateTime)
                Case "uniqueidentifier" : Return GetType(Guid)
                Case "varbinary", "image", "binary" : Return GetType(Byte())
                Case "decimal", "money", "numeric" : Return GetType(Decimal)
                Case "float", "real" : Return GetType(Double)
                Case Else : Return GetType(String)
            End Select
        End Function

        Private Shared Function ToClr(v As Object, t As Type) As Object
            If v Is Nothing OrElse IsDBNull(v) Then Return DBNull.Value
            If v.GetType() Is t Then Return v
            Try
                If t Is GetType(String) Then
                    If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
                    If TypeOf v Is Byte() Then Return Encoding.UTF8.GetString(CType(v, Byte()))
                    Return Convert.ToString(v, CultureInfo.InvariantCulture)
                ElseIf t Is GetType(Boolean) Then
                    If TypeOf v Is String Then
                        Dim s As String = CStr(v).Trim().ToLowerInvariant()
                        Return s = "1" OrElse s = "true" OrElse s = "yes"
                    End If
                    Return Convert.ToInt64(v) <> 0
                ElseIf t Is GetType(DateTime) Then
                    If TypeOf v Is String Then Return DateTime.Parse(CStr(v), CultureInfo.InvariantCulture)
                    If TypeOf v Is Double Then Return DateTime.FromOADate(CDbl(v))
                    Return Convert.ToDateTime(v, CultureInfo.InvariantCulture)
                ElseIf t Is GetType(Guid) Then
                    If TypeOf v Is Byte() Then Return New Guid(CType(v, Byte()))
                    Return New Guid(CStr(v))
                ElseIf t Is GetType(Byte()) Then
                    If TypeOf v Is String Then Return Encoding.UTF8.GetBytes(CStr(v))
                    Return DBNull.Value
                Else
                    Return Convert.ChangeType(v, t, CultureInfo.InvariantCulture)
                End If
            Catch
                Return DBNull.Value
            End Try
        End Function

        ''' <summary>What SQLite stores: dates as ISO text, Guids as text, Booleans as 0/1.</summary>
        Private Shared Function ToSqlite(v As Object) As Object
            If v Is Nothing OrElse IsDBNull(v) Then Return DBNull.Value
            If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
            If TypeOf v Is Guid Then Return v.ToString()
            If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
            If TypeOf v Is Decimal Then Return CDbl(v)
            If TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then Return CLng(v)
            Return v
        End Function

        ''' <summary>Splits a script at ";" outside quotes, brackets and comments; drops empty pieces.</summary>
        Public Shared Function SplitStatements(script As String) As List(Of String)
            Dim list As New List(Of String)
            Dim sb As New StringBuilder
            Dim hasCode As Boolean = False
            Dim i As Integer = 0
            While i < script.Length
                Dim c As Char = script(i)
                If c = "-"c AndAlso i + 1 < script.Length AndAlso script(i + 1) = "-"c Then
                    Dim e As Integer = script.IndexOf(vbLf, i)
                    If e < 0 Then e = script.Length
                    i = e : Continue While
                ElseIf c = "/"c AndAlso i + 1 < script.Length AndAlso script(i + 1) = "*"c Then
                    Dim e As Integer = script.IndexOf("*/", i + 2)
                    i = If(e < 0, script.Length, e + 2) : Continue While
                ElseIf c = "'"c OrElse c = """"c OrElse c = "["c Then
                    Dim close As Char = If(c = "["c, "]"c, c)
                    Dim e As Integer = script.IndexOf(close, i + 1)
                    If e < 0 Then e = script.Length - 1
                    sb.Append(script, i, e - i + 1)
                    hasCode = True
                    i = e + 1 : Continue While
                ElseIf c = ";"c Then
                    If hasCode Then list.Add(sb.ToString())
                    sb.Clear() : hasCode = False
                Else
                    sb.Append(c)
                    If Not Char.IsWhiteSpace(c) Then hasCode = True
                End If
                i += 1
            End While
            If hasCode Then list.Add(sb.ToString())
            Return list
        End Function

        ''' <summary>The distinct @names a statement uses, outside quotes.</summary>
        Private Shared Function FindParameters(stmt As String) As List(Of String)
            Dim list As New List(Of String)
            Dim i As Integer = 0
            While i < stmt.Length
                Dim c As Char = stmt(i)
                If c = "'"c OrElse c = """"c OrElse c = "["c Then
                    Dim e As Integer = stmt.IndexOf(If(c = "["c, "]"c, c), i + 1)
                    i = If(e < 0, stmt.Length, e + 1) : Continue While
                ElseIf c = "@"c Then
                    Dim e As Integer = i + 1
                    While e < stmt.Length AndAlso (Char.IsLetterOrDigit(stmt(e)) OrElse stmt(e) = "_"c)
                        e += 1
                    End While
                    Dim name As String = stmt.Substring(i, e - i)
                    If name.Length > 1 AndAlso Not list.Contains(name) Then list.Add(name)
                    i = e : Continue While
                End If
                i += 1
            End While
            Return list
        End Function
    End Class

End Namespace
