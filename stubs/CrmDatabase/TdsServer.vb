' Stands in for SQL Server's network side: a TDS 7.4 listener on 127.0.0.1 for System.Data.SqlClient
' (Mono's managed client, Encrypt off). It answers pre-login (no encryption), login, SQL batches,
' RPC calls (stored procedures, sp_executesql), SqlBulkCopy's bulk loads and attention, and runs each request on
' a CrmStore. Result sets go back with column metadata and typed rows, row counts as DONE tokens,
' RETURN values as RETURNSTATUS, output parameters as RETURNVALUE and failures as SQL errors.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Namespace CrmDatabase

    Public Class TdsServer
        Private ReadOnly m_Store As CrmStore
        Private ReadOnly m_Port As Integer
        Private m_Listener As TcpListener

        Public Sub New(store As CrmStore, port As Integer)
            m_Store = store
            m_Port = port
        End Sub

        ''' <summary>The port it listens on (useful when started with port 0).</summary>
        Public ReadOnly Property Port As Integer
            Get
                Return CType(m_Listener.LocalEndpoint, IPEndPoint).Port
            End Get
        End Property

        Public Sub Start()
            ' Binds only to the loopback address, so only clients on the same machine can connect,
            ' whereas SQL Server can also listen on other network addresses.
            m_Listener = New TcpListener(IPAddress.Loopback, m_Port)
            m_Listener.Start()
            Dim t As New Thread(AddressOf AcceptLoop)
            t.IsBackground = True
            t.Start()
        End Sub

        Public Sub [Stop]()
            m_Listener.Stop()
        End Sub

        Private Sub AcceptLoop()
            Try
                While True
                    Dim client As TcpClient = m_Listener.AcceptTcpClient()
                    Dim t As New Thread(Sub() Serve(client))
                    t.IsBackground = True
                    t.Start()
                End While
            Catch
                ' listener stopped
            End Try
        End Sub

        Private Sub Serve(client As TcpClient)
            Using client
                Dim session As New TdsSession(m_Store, client.GetStream())
                Try
                    session.Run()
                Catch ex As IOException
                Catch ex As ObjectDisposedException
                Catch ex As Exception
                    Console.Error.WriteLine("CrmDatabase: " & ex.ToString())
                End Try
            End Using
        End Sub
    End Class

    ''' <summary>One client connection.</summary>
    Friend Class TdsSession
        Private Const PacketSize As Integer = 4096
        Private ReadOnly m_Store As CrmStore
        Private ReadOnly m_Stream As Stream
        Private m_BulkColumns As List(Of TdsColumn)
        Private m_BulkTable As String

        ' SQL_Latin1_General_CP1_CI_AS
        Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

        Public Sub New(store As CrmStore, stream As Stream)
            m_Store = store
            m_Stream = stream
        End Sub

        Public Sub Run()
            While True
                Dim type As Byte
                Dim msg As Byte() = ReadMessage(type)
                If msg Is Nothing Then Return
                Select Case type
                    Case &H12 : PreLogin()
                    Case &H10 : Login()
                    Case &H1 : SqlBatch(msg)
                    Case &H3 : Rpc(msg)
                    Case &H7 : BulkLoad(msg)
                    Case &H6 : Attention()
                    Case Else
                        Dim w As New TdsWriter
                        w.ErrorToken("Request type " & type & " is not supported.")
                        w.Done(&HFD, &H2, 0)
                        Send(w)
                End Select
            End While
        End Sub

        Private Function ReadMessage(ByRef type As Byte) As Byte()
            Dim body As New MemoryStream
            Dim header(7) As Byte
            Do
                If Not ReadFull(header, 8) Then Return Nothing
                type = header(0)
                Dim length As Integer = header(2) * 256 + header(3)
                Dim data(length - 9) As Byte
                If length > 8 AndAlso Not ReadFull(data, length - 8) Then Return Nothing
                body.Write(data, 0, length - 8)
                If (header(1) And 1) = 1 Then Exit Do
            Loop
            Return body.ToArray()
        End Function

        Private Function ReadFull(buffer As Byte(), count As Integer) As Boolean
            Dim got As Integer = 0
            While got < count
                Dim n As Integer = m_Stream.Read(buffer, got, count - got)
                If n <= 0 Then Return False
                got += n
            End While
            Return True
        End Function

        Private Sub Send(w As TdsWriter, Optional type As Byte = 4)
            Dim data As Byte() = w.ToArray()
            Dim offset As Integer = 0
            Dim packetId As Byte = 1
            Do
                Dim n As Integer = Math.Min(PacketSize - 8, data.Length - offset)
                Dim last As Boolean = offset + n >= data.Length
                Dim packet(n + 7) As Byte
                packet(0) = type
                packet(1) = If(last, CByte(1), CByte(0))
                packet(2) = CByte((n + 8) >> 8)
                packet(3) = CByte((n + 8) And &HFF)
                packet(6) = packetId
                Buffer.BlockCopy(data, offset, packet, 8, n)
                m_Stream.Write(packet, 0, packet.Length)
                offset += n
                packetId = CByte((packetId + 1) Mod 256)
                If last Then Exit Do
            Loop
            m_Stream.Flush()
        End Sub

        Private Sub PreLogin()
            ' VERSION, ENCRYPTION = not supported, INSTOPT, THREADID, MARS off
            Dim w As New TdsWriter
            Dim options As Byte() = {0, 1, 2, 3, 4}
            Dim lengths As Integer() = {6, 1, 1, 4, 1}
            Dim offset As Integer = options.Length * 5 + 1
            For i As Integer = 0 To options.Length - 1
                w.Byte(options(i)) : w.U16BE(offset) : w.U16BE(lengths(i))
                offset += lengths(i)
            Next
            w.Byte(&HFF)
            w.Bytes({14, 0, 0, 0, 0, 0})
            ' Always answers the encryption option with "not supported", whatever the client
            ' asked, so a client that requires encryption cannot connect. SQL Server can offer TLS
            ' here.
            w.Byte(2)
            w.Byte(0)
            w.UInt(0)
            ' Always reports MARS as off, so a client cannot run several active result sets on one
            ' connection, which SQL Server supports.
            w.Byte(0)
            Send(w)
        End Sub

        ''' <summary>
        ''' Never reads the login message, so any user name and password are accepted. SQL Server
        ''' checks credentials and rejects a failed login.
        ''' </summary>
        Private Sub Login()
            Dim w As New TdsWriter
            ' Always reports the database as CRM, ignoring whatever database the login names,
            ' whereas SQL Server switches to the requested database or fails the login.
            w.EnvChange(1, "CRM", "master")
            w.Byte(&HE3) : w.U16(3 + 5) : w.Byte(7) : w.Byte(5) : w.Bytes(Collation) : w.Byte(0)
            ' Fixes the packet size at 4096 whatever size the client asked for, whereas SQL Server
            ' accepts the client's requested size within its limits.
            w.EnvChange(4, PacketSize.ToString(), PacketSize.ToString())
            ' LOGINACK: interface 1, TDS 7.4, program name, version 14.0
            Dim prog As String = "CrmDatabase"
            w.Byte(&HAD) : w.U16(1 + 4 + 1 + prog.Length * 2 + 4)
            w.Byte(1) : w.Bytes({&H74, 0, 0, 4}) : w.BVarChar(prog) : w.Bytes({14, 0, 0, 0})
            w.Done(&HFD, 0, 0)
            Send(w)
        End Sub

        Private Sub Attention()
            Dim w As New TdsWriter
            ' Only acknowledges the attention. Each request is answered in full before the next
            ' message is read, so nothing is ever cancelled, whereas SQL Server stops the running
            ' request.
            w.Done(&HFD, &H20, 0)
            Send(w)
        End Sub

        Private Shared Function SkipHeaders(msg As Byte()) As Integer
            If msg.Length < 4 Then Return 0
            Dim total As Integer = BitConverter.ToInt32(msg, 0)
            If total >= 4 AndAlso total <= msg.Length Then Return total
            Return 0
        End Function

        Private Sub SqlBatch(msg As Byte())
            Dim pos As Integer = SkipHeaders(msg)
            Dim sql As String = Encoding.Unicode.GetString(msg, pos, msg.Length - pos)
            Dim w As New TdsWriter
            Try
                If Not BulkCopyBatch(sql, w) Then
                    Dim r As CrmResult = m_Store.RunSql(sql, Nothing)
                    WriteResults(w, r, &HFD)
                    w.Done(&HFD, 0, 0)
                End If
            Catch ex As Exception
                w.ErrorToken(ex.Message)
                w.Done(&HFD, &H2, 0)
            End Try
            Send(w)
        End Sub

        ''' <summary>
        ''' What SqlBulkCopy sends before the rows: a metadata query for the destination table, then
        ''' "insert bulk table (columns)". The rows then arrive as a bulk-load message.
        ''' </summary>
        Private Function BulkCopyBatch(sql As String, w As TdsWriter) As Boolean
            Dim m = Text.RegularExpressions.Regex.Match(sql, "^\s*insert\s+bulk\s+([^\s(]+)", Text.RegularExpressions.RegexOptions.IgnoreCase)
            If m.Success Then
                m_BulkTable = CrmStore.ProcName(m.Groups(1).Value)
                w.Done(&HFD, 0, 0)
                Return True
            End If
            m = Text.RegularExpressions.Regex.Match(sql, "select\s+@@trancount;\s*SET\s+FMTONLY\s+ON\s+select\s+\*\s+from\s+([^\s]+)\s+SET\s+FMTONLY\s+OFF", Text.RegularExpressions.RegexOptions.IgnoreCase)
            If Not m.Success Then Return False
            Dim table As String = CrmStore.ProcName(m.Groups(1).Value)
            ' 1: @@trancount
            Dim t1 As New DataTable
            t1.Columns.Add("", GetType(Integer)).ExtendedProperties("SqlType") = "int"
            ' Always reports a transaction count of 0, whereas SQL Server returns the session's
            ' real count of open transactions.
            t1.Rows.Add(0)
            w.Table(t1)
            w.Done(&HFD, &H11, 1)
            ' 2: the table's columns, no rows
            Dim info As CrmResult = m_Store.RunSql("select name, type from pragma_table_info('" & table.Replace("'", "''") & "')", Nothing)
            Dim t2 As New DataTable
            For Each row As DataRow In info.DataSet.Tables(0).Rows
                Dim sqlType As String = CStr(row("type")).ToLowerInvariant()
                If sqlType.Contains("(") Then sqlType = sqlType.Substring(0, sqlType.IndexOf("("))
                If sqlType = "integer" Then sqlType = "bigint"
                t2.Columns.Add(CStr(row("name")), CrmStore.ClrType(sqlType)).ExtendedProperties("SqlType") = sqlType
            Next
            w.Table(t2)
            w.Done(&HFD, &H11, 0)
            ' 3: sp_tablecollations_100: name, colid, collation details (nothing to report)
            Dim t3 As New DataTable
            t3.Columns.Add("colid", GetType(Integer)).ExtendedProperties("SqlType") = "int"
            t3.Columns.Add("name", GetType(String)).ExtendedProperties("SqlType") = "nvarchar"
            t3.Columns.Add("tds_collation_100", GetType(Byte())).ExtendedProperties("SqlType") = "varbinary"
            t3.Columns.Add("collation_name", GetType(String)).ExtendedProperties("SqlType") = "nvarchar"
            For i As Integer = 0 To t2.Columns.Count - 1
                If t2.Columns(i).DataType Is GetType(String) Then
                    t3.Rows.Add(i + 1, t2.Columns(i).ColumnName, Collation, "SQL_Latin1_General_CP1_CI_AS")
                Else
                    t3.Rows.Add(i + 1, t2.Columns(i).ColumnName, DBNull.Value, DBNull.Value)
                End If
            Next
            w.Table(t3)
            w.Done(&HFF, &H11, t3.Rows.Count)
            w.Byte(&H79) : w.UInt(0)
            w.Done(&HFE, 0, 0)
            w.Done(&HFD, 0, 0)
            Return True
        End Function

        Private Sub BulkLoad(msg As Byte())
            Dim w As New TdsWriter
            Try
                Dim r As New TdsReader(msg)
                Dim count As Integer = 0
                While r.Remaining > 0
                    Dim token As Byte = r.Byte()
                    Select Case token
                        Case &H81
                            m_BulkColumns = New List(Of TdsColumn)
                            Dim n As Integer = r.U16()
                            For i As Integer = 1 To n
                                r.UInt() : r.U16()
                                Dim c As TdsColumn = r.TypeInfo()
                                If c.Type = &H63 OrElse c.Type = &H23 OrElse c.Type = &H22 Then
                                    Dim parts As Integer = r.Byte()
                                    For p As Integer = 1 To parts
                                        r.UsVarChar()
                                    Next
                                End If
                                c.Name = r.BVarChar()
                                m_BulkColumns.Add(c)
                            Next
                        Case &HD1
                            Dim values As New Dictionary(Of String, Object)
                            Dim names As New List(Of String)
                            For Each c In m_BulkColumns
                                values("@" & c.Name) = r.Value(c, True)
                                names.Add("[" & c.Name & "]")
                            Next
                            Dim sql As String = "insert into [" & m_BulkTable & "] (" & String.Join(", ", names) & ") values (" &
                                String.Join(", ", m_BulkColumns.ConvertAll(Function(c) "@" & c.Name)) & ")"
                            m_Store.RunSql(sql, values)
                            count += 1
                        Case &HFD, &HFE, &HFF
                            r.Skip(12)
                        Case Else
                            Throw New CrmException("Bulk load token " & token & " is not supported.")
                    End Select
                End While
                w.Done(&HFD, &H10, count)
            Catch ex As Exception
                w.ErrorToken(ex.Message)
                w.Done(&HFD, &H2, 0)
            End Try
            Send(w)
        End Sub

        Private Sub Rpc(msg As Byte())
            Dim w As New TdsWriter
            Try
                Dim r As New TdsReader(msg)
                r.Skip(SkipHeaders(msg))
                Dim nameLen As Integer = r.U16()
                Dim name As String
                If nameLen = &HFFFF Then
                    Dim procId As Integer = r.U16()
                    ' Of the numbered system procedures, only sp_executesql (10) is recognised.
                    ' Others, such as sp_prepare or sp_execute, get a placeholder name and go to
                    ' RunProcedure, whereas SQL Server runs them.
                    name = If(procId = 10, "sp_executesql", "proc#" & procId)
                Else
                    name = r.Chars(nameLen)
                End If
                r.U16() ' option flags
                Dim params As New List(Of TdsColumn)
                While r.Remaining > 0
                    Dim b As Byte = r.Peek()
                    ' Reading stops at the next RPC in the same message, so only the first call is
                    ' run and any that follow are dropped. SQL Server runs each RPC in the batch.
                    If b = &H80 OrElse b = &HFF Then Exit While ' another RPC in the batch: not used by the add-in
                    Dim pname As String = r.BVarChar()
                    Dim status As Byte = r.Byte()
                    Dim p As TdsColumn = r.TypeInfo()
                    p.Name = pname
                    p.Output = (status And 1) = 1
                    p.Value = r.Value(p, False)
                    params.Add(p)
                End While

                Dim result As CrmResult
                Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                If CrmStore.ProcName(name).ToLowerInvariant() = "sp_executesql" Then
                    ' Parameter 1, the parameter definition string, is skipped and the values are
                    ' passed by name as sent. SQL Server parses that definition and fails when a
                    ' parameter is missing from it.
                    For i As Integer = 2 To params.Count - 1
                        values(params(i).Name) = params(i).Value
                    Next
                    result = m_Store.RunSql(CStr(params(0).Value), values)
                Else
                    For Each p In params
                        If p.Name <> "" Then values(p.Name) = p.Value
                    Next
                    result = m_Store.RunProcedure(name, values)
                End If
                WriteResults(w, result, &HFF)
                w.Byte(&H79) : w.UInt(CUInt(result.ReturnValue And &HFFFFFFFFL))
                For i As Integer = 0 To params.Count - 1
                    If params(i).Output Then w.ReturnValue(i, params(i), result.Value(params(i).Name))
                Next
                w.Done(&HFE, 0, 0)
            Catch ex As Exception
                w.ErrorToken(ex.Message)
                w.Done(&HFE, &H2, 0)
            End Try
            Send(w)
        End Sub

        ''' <summary>Each result set, then its DONE(IN PROC) with the row count; a row count alone for the rest.</summary>
        Private Shared Sub WriteResults(w As TdsWriter, r As CrmResult, doneToken As Byte)
            For Each item In r.Results
                If item.Table IsNot Nothing Then
                    w.Table(item.Table)
                    w.Done(doneToken, &H11, item.RowCount)
                Else
                    w.Done(doneToken, &H11, item.RowCount, &HC3)
                End If
            Next
        End Sub
    End Class

    ''' <summary>A parameter or column as TDS describes it.</summary>
    Friend Class TdsColumn
        Public Name As String = ""
        Public Type As Byte
        Public MaxLength As Integer
        Public Precision As Byte
        Public Scale As Byte
        Public Output As Boolean
        Public Value As Object
    End Class

    Friend Class TdsReader
        Private ReadOnly m_Data As Byte()
        Private m_Pos As Integer

        Public Sub New(data As Byte())
            m_Data = data
        End Sub

        Public ReadOnly Property Remaining As Integer
            Get
                Return m_Data.Length - m_Pos
            End Get
        End Property

        Public Sub Skip(n As Integer)
            m_Pos += n
        End Sub

        Public Function Peek() As Byte
            Return m_Data(m_Pos)
        End Function

        Public Function [Byte]() As Byte
            m_Pos += 1
            Return m_Data(m_Pos - 1)
        End Function

        Public Function U16() As Integer
            m_Pos += 2
            Return BitConverter.ToUInt16(m_Data, m_Pos - 2)
        End Function

        Public Function UInt() As UInteger
            m_Pos += 4
            Return BitConverter.ToUInt32(m_Data, m_Pos - 4)
        End Function

        Public Function Bytes(n As Integer) As Byte()
            Dim b(n - 1) As Byte
            Buffer.BlockCopy(m_Data, m_Pos, b, 0, n)
            m_Pos += n
            Return b
        End Function

        Public Function Chars(n As Integer) As String
            Dim s As String = Encoding.Unicode.GetString(m_Data, m_Pos, n * 2)
            m_Pos += n * 2
            Return s
        End Function

        Public Function BVarChar() As String
            Return Chars([Byte]())
        End Function

        Public Function UsVarChar() As String
            Return Chars(U16())
        End Function

        Public Function TypeInfo() As TdsColumn
            Dim c As New TdsColumn
            c.Type = [Byte]()
            Select Case c.Type
                Case &H26, &H68, &H6D, &H6E, &H6F, &H24 ' INTN BITN FLTN MONEYN DATETIMN GUID
                    c.MaxLength = [Byte]()
                Case &H6A, &H6C ' DECIMALN NUMERICN
                    c.MaxLength = [Byte]() : c.Precision = [Byte]() : c.Scale = [Byte]()
                Case &H30 : c.MaxLength = 1
                Case &H34 : c.MaxLength = 2
                Case &H38 : c.MaxLength = 4
                Case &H7F : c.MaxLength = 8
                Case &H32 : c.MaxLength = 1
                Case &H3E, &H3D, &H3C : c.MaxLength = 8
                Case &HE7, &HEF, &HA7, &HAF ' NVARCHAR NCHAR VARCHAR CHAR
                    c.MaxLength = U16() : Skip(5)
                Case &HA5, &HAD ' VARBINARY BINARY
                    c.MaxLength = U16()
                Case &H63, &H23 ' NTEXT TEXT
                    c.MaxLength = CInt(UInt()) : Skip(5)
                Case &H22 ' IMAGE
                    c.MaxLength = CInt(UInt())
                Case &H28 ' DATEN
                Case &H29, &H2A, &H2B ' TIMEN DATETIME2N DATETIMEOFFSETN
                    c.Scale = [Byte]()
                Case Else
                    ' Types outside this list, such as xml, sql_variant, user-defined types or
                    ' table-valued parameters, fail the whole request here, whereas SQL Server
                    ' accepts them.
                    Throw New CrmException("Parameter type 0x" & Hex(c.Type) & " is not supported.")
            End Select
            Return c
        End Function

        Public Function Value(c As TdsColumn, bulk As Boolean) As Object
            Select Case c.Type
                Case &H30, &H34, &H38, &H7F, &H32, &H3E, &H3D, &H3C
                    Return Fixed(c.Type, Bytes(c.MaxLength))
                Case &H26, &H68, &H6D, &H6E, &H6F, &H24, &H6A, &H6C, &H28, &H29, &H2A, &H2B
                    Dim n As Integer = [Byte]()
                    If n = 0 Then Return DBNull.Value
                    Dim b As Byte() = Bytes(n)
                    Select Case c.Type
                        Case &H26 : Return If(n = 1, CInt(b(0)), If(n = 2, CInt(BitConverter.ToInt16(b, 0)), If(n = 4, CObj(BitConverter.ToInt32(b, 0)), BitConverter.ToInt64(b, 0))))
                        Case &H68 : Return b(0) <> 0
                        Case &H6D : Return If(n = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
                        Case &H6E : Return If(n = 4, CDec(BitConverter.ToInt32(b, 0)) / 10000D, CDec((CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000D)
                        Case &H6F
                            If n = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                            Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) * 10 / 3.0))
                        Case &H24 : Return New Guid(b)
                        Case &H6A, &H6C
                            Dim lo As Integer = BitConverter.ToInt32(b, 1), mid As Integer = BitConverter.ToInt32(b, 5), hi As Integer = If(n >= 13, BitConverter.ToInt32(b, 9), 0)
                            Return New Decimal(lo, mid, hi, b(0) = 0, c.Scale)
                        Case &H28 : Return New DateTime(1, 1, 1).AddDays(b(0) Or (CInt(b(1)) << 8) Or (CInt(b(2)) << 16))
                        Case Else
                            Dim timeLen As Integer = If(c.Scale <= 2, 3, If(c.Scale <= 4, 4, 5))
                            Dim ticks As Long = 0
                            For i As Integer = timeLen - 1 To 0 Step -1
                                ticks = (ticks << 8) Or b(i)
                            Next
                            ticks = ticks * CLng(Math.Pow(10, 7 - c.Scale))
                            If c.Type = &H29 Then Return New DateTime(ticks)
                            ' For datetimeoffset, the two trailing offset bytes are never read, so
                            ' the value comes back as a DateTime without its offset. SQL Server
                            ' keeps the offset.
                            Dim days As Integer = b(timeLen) Or (CInt(b(timeLen + 1)) << 8) Or (CInt(b(timeLen + 2)) << 16)
                            Return New DateTime(1, 1, 1).AddDays(days).AddTicks(ticks)
                    End Select
                Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD
                    Dim b As Byte()
                    If c.MaxLength = &HFFFF Then
                        b = Plp()
                    Else
                        Dim n As Integer = U16()
                        If n = &HFFFF Then Return DBNull.Value
                        b = Bytes(n)
                    End If
                    If b Is Nothing Then Return DBNull.Value
                    Return Decode(c.Type, b)
                Case &H63, &H23, &H22
                    If bulk Then
                        Dim ptr As Integer = [Byte]()
                        If ptr = 0 Then Return DBNull.Value
                        Skip(ptr + 8)
                    End If
                    Dim n As Integer = CInt(UInt())
                    If n = -1 Then Return DBNull.Value
                    Return Decode(c.Type, Bytes(n))
            End Select
            Return DBNull.Value
        End Function

        Private Shared Function Decode(typ As Byte, b As Byte()) As Object
            Select Case typ
                Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(b)
                ' varchar, char and text bytes are decoded as ISO-8859-1 whatever collation the
                ' client sent. SQL Server uses the collation's code page, which is 1252 for
                ' SQL_Latin1_General_CP1, so characters that the two code pages map differently
                ' come out changed.
                Case &HA7, &HAF, &H23 : Return Encoding.GetEncoding(28591).GetString(b)
                Case Else : Return b
            End Select
        End Function

        Private Function Plp() As Byte()
            Dim total As ULong = BitConverter.ToUInt64(m_Data, m_Pos)
            m_Pos += 8
            If total = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
            Dim ms As New MemoryStream
            Do
                Dim n As Integer = CInt(UInt())
                If n = 0 Then Exit Do
                ms.Write(m_Data, m_Pos, n)
                m_Pos += n
            Loop
            Return ms.ToArray()
        End Function

        Private Shared Function Fixed(typ As Byte, b As Byte()) As Object
            Select Case typ
                Case &H30 : Return CInt(b(0))
                Case &H34 : Return CInt(BitConverter.ToInt16(b, 0))
                Case &H38 : Return BitConverter.ToInt32(b, 0)
                Case &H7F : Return BitConverter.ToInt64(b, 0)
                Case &H32 : Return b(0) <> 0
                Case &H3E : Return BitConverter.ToDouble(b, 0)
                Case &H3C : Return CDec((CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000D
                Case Else : Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) * 10 / 3.0))
            End Select
        End Function
    End Class

    Friend Class TdsWriter
        Private ReadOnly m_Buf As New MemoryStream

        Public Function ToArray() As Byte()
            Return m_Buf.ToArray()
        End Function

        Public Sub [Byte](b As Integer)
            m_Buf.WriteByte(CByte(b And &HFF))
        End Sub

        Public Sub Bytes(b As Byte())
            m_Buf.Write(b, 0, b.Length)
        End Sub

        Public Sub U16(v As Integer)
            [Byte](v) : [Byte](v >> 8)
        End Sub

        Public Sub U16BE(v As Integer)
            [Byte](v >> 8) : [Byte](v)
        End Sub

        Public Sub UInt(v As UInteger)
            Bytes(BitConverter.GetBytes(v))
        End Sub

        Public Sub Int(v As Integer)
            Bytes(BitConverter.GetBytes(v))
        End Sub

        Public Sub BVarChar(s As String)
            [Byte](s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
        End Sub

        Public Sub UsVarChar(s As String)
            U16(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
        End Sub

        Public Sub EnvChange(type As Integer, newValue As String, oldValue As String)
            [Byte](&HE3) : U16(3 + (newValue.Length + oldValue.Length) * 2)
            [Byte](type) : BVarChar(newValue) : BVarChar(oldValue)
        End Sub

        ''' <summary>curCmd: &amp;HC1 after a SELECT (its rows are not "affected"), &amp;HC3 otherwise.</summary>
        Public Sub Done(token As Byte, status As Integer, count As Long, Optional curCmd As Integer = &HC1)
            [Byte](token) : U16(status) : U16(curCmd) : Bytes(BitConverter.GetBytes(count))
        End Sub

        Public Sub ErrorToken(message As String)
            Dim server As String = "CrmDatabase"
            [Byte](&HAA)
            U16(4 + 1 + 1 + 2 + message.Length * 2 + 1 + server.Length * 2 + 1 + 4)
            Int(50000) : [Byte](1) : [Byte](16)
            UsVarChar(message) : BVarChar(server) : BVarChar("") : Int(1)
        End Sub

        ''' <summary>The wire type for a column: what CrmStore declared, widened to ntext/image for long values.</summary>
        Private Shared Function WireType(col As DataColumn) As String
            Dim t As String = If(TryCast(col.ExtendedProperties("SqlType"), String), "")
            Select Case t
                Case "int", "smallint", "tinyint" : Return "int"
                Case "bigint" : Return "bigint"
                Case "bit" : Return "bit"
                Case "float", "real" : Return "float"
                ' decimal and numeric values go out as money, so only four decimal places survive,
                ' and a value outside money's range overflows. SQL Server sends them as DECIMALN
                ' with their declared precision and scale.
                Case "decimal", "money", "numeric" : Return "money"
                ' date and smalldatetime columns are described as datetime, so clients see the
                ' wider type. SQL Server reports their own types.
                Case "datetime", "date", "smalldatetime" : Return "datetime"
                Case "uniqueidentifier" : Return "guid"
                Case "ntext", "text" : Return "ntext"
                Case "image" : Return "image"
            End Select
            If col.DataType Is GetType(Byte()) Then
                For Each row As DataRow In col.Table.Rows
                    If Not IsDBNull(row(col)) AndAlso CType(row(col), Byte()).Length > 8000 Then Return "image"
                Next
                Return "varbinary"
            End If
            If col.DataType Is GetType(Integer) Then Return "int"
            If col.DataType Is GetType(Long) Then Return "bigint"
            If col.DataType Is GetType(Boolean) Then Return "bit"
            If col.DataType Is GetType(Double) Then Return "float"
            If col.DataType Is GetType(Decimal) Then Return "money"
            If col.DataType Is GetType(DateTime) Then Return "datetime"
            If col.DataType Is GetType(Guid) Then Return "guid"
            For Each row As DataRow In col.Table.Rows
                If Not IsDBNull(row(col)) AndAlso CStr(row(col)).Length > 4000 Then Return "ntext"
            Next
            Return "nvarchar"
        End Function

        Private Sub TypeInfo(wire As String)
            Select Case wire
                Case "int" : [Byte](&H26) : [Byte](4)
                Case "bigint" : [Byte](&H26) : [Byte](8)
                Case "bit" : [Byte](&H68) : [Byte](1)
                Case "float" : [Byte](&H6D) : [Byte](8)
                Case "money" : [Byte](&H6E) : [Byte](8)
                Case "datetime" : [Byte](&H6F) : [Byte](8)
                Case "guid" : [Byte](&H24) : [Byte](16)
                Case "varbinary" : [Byte](&HA5) : U16(8000)
                Case "image" : [Byte](&H22) : UInt(&H7FFFFFFF)
                Case "ntext" : [Byte](&H63) : UInt(&H7FFFFFFF) : Bytes({&H9, &H4, &HD0, &H0, &H34})
                ' Every character column is described with the same fixed collation bytes, whereas
                ' SQL Server sends each column's own collation.
                Case Else : [Byte](&HE7) : U16(8000) : Bytes({&H9, &H4, &HD0, &H0, &H34})
            End Select
        End Sub

        Private Sub Value(wire As String, v As Object)
            Dim isNull As Boolean = v Is Nothing OrElse IsDBNull(v)
            Select Case wire
                Case "int", "bigint", "bit", "float", "money", "datetime", "guid"
                    If isNull Then [Byte](0) : Return
                    Select Case wire
                        Case "int" : [Byte](4) : Int(Convert.ToInt32(v))
                        Case "bigint" : [Byte](8) : Bytes(BitConverter.GetBytes(Convert.ToInt64(v)))
                        Case "bit" : [Byte](1) : [Byte](If(Convert.ToBoolean(v), 1, 0))
                        Case "float" : [Byte](8) : Bytes(BitConverter.GetBytes(Convert.ToDouble(v)))
                        Case "money"
                            Dim m As Long = CLng(Decimal.Round(Convert.ToDecimal(v) * 10000D))
                            [Byte](8) : Int(CInt(m >> 32)) : UInt(CUInt(m And &HFFFFFFFFL))
                        Case "datetime"
                            Dim d As DateTime = Convert.ToDateTime(v)
                            Dim days As Integer = CInt((d.Date - New DateTime(1900, 1, 1)).TotalDays)
                            [Byte](8) : Int(days) : UInt(CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 3 / 10)))
                        Case "guid"
                            [Byte](16) : Bytes(If(TypeOf v Is Guid, CType(v, Guid), New Guid(CStr(v))).ToByteArray())
                    End Select
                Case "varbinary", "nvarchar"
                    If isNull Then U16(&HFFFF) : Return
                    Dim b As Byte() = If(wire = "varbinary", CType(v, Byte()), Encoding.Unicode.GetBytes(Convert.ToString(v)))
                    U16(b.Length) : Bytes(b)
                Case Else ' ntext, image: text pointer, timestamp, length, data
                    If isNull Then [Byte](0) : Return
                    Dim b As Byte() = If(wire = "image", CType(v, Byte()), Encoding.Unicode.GetBytes(Convert.ToString(v)))
                    [Byte](16) : Bytes(New Byte(15) {}) : Bytes(New Byte(7) {}) : Int(b.Length) : Bytes(b)
            End Select
        End Sub

        Public Sub Table(t As DataTable)
            Dim wires As New List(Of String)
            [Byte](&H81) : U16(t.Columns.Count)
            For Each col As DataColumn In t.Columns
                Dim wire As String = WireType(col)
                wires.Add(wire)
                UInt(0) : U16(1)
                TypeInfo(wire)
                If wire = "ntext" OrElse wire = "image" Then [Byte](1) : UsVarChar("CrmTable")
                BVarChar(col.ColumnName)
            Next
            For Each row As DataRow In t.Rows
                [Byte](&HD1)
                For i As Integer = 0 To t.Columns.Count - 1
                    Value(wires(i), row(i))
                Next
            Next
        End Sub

        ''' <summary>An output parameter's final value, sent back with the type the caller gave it.</summary>
        Public Sub ReturnValue(ordinal As Integer, p As TdsColumn, v As Object)
            Dim wire As String
            Select Case p.Type
                Case &H26, &H30, &H34, &H38, &H7F : wire = If(p.MaxLength = 8, "bigint", "int")
                Case &H68, &H32 : wire = "bit"
                Case &H6D, &H3E : wire = "float"
                Case &H6E, &H3C, &H6A, &H6C : wire = "money"
                Case &H6F, &H3D, &H28, &H2A : wire = "datetime"
                Case &H24 : wire = "guid"
                Case &HA5, &HAD, &H22 : wire = "varbinary"
                Case Else : wire = "nvarchar"
            End Select
            [Byte](&HAC) : U16(ordinal) : BVarChar(p.Name) : [Byte](1) : UInt(0) : U16(1)
            TypeInfo(wire)
            Value(wire, v)
        End Sub
    End Class

End Namespace
