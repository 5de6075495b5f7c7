' Stands in for the CRM's SQL Server: the program that serves the CRM database (CrmStore) over TDS
' on 127.0.0.1 to System.Data.SqlClient.
'   mono CrmDatabase.exe [--port 1433] [--db crm.db] [--sql "statement"]
' --sql runs one SQL statement (or a script) on the database, prints what it returns and exits.
Namespace CrmDatabase

    ''' <summary>
    ''' Parses --port, --db and --sql, returning 2 on any other argument. With --sql it runs that
    ''' text once, prints each result set tab-separated or its row count, and returns 0, or 1 on
    ''' error. Otherwise it serves TDS and blocks forever.
    ''' </summary>
    Public Module Program

        Public Function Main(args As String()) As Integer
            Dim port As Integer = 1433
            Dim dbFile As String = "crm.db"
            Dim sql As String = Nothing
            Dim i As Integer = 0
            While i < args.Length
                Select Case args(i).ToLowerInvariant()
                    Case "--port" : i += 1 : port = CInt(args(i))
                    Case "--db" : i += 1 : dbFile = args(i)
                    Case "--sql" : i += 1 : sql = args(i)
                    Case Else
                        Console.Error.WriteLine("usage: CrmDatabase.exe [--port 1433] [--db crm.db] [--sql ""statement""]")
                        Return 2
                End Select
                i += 1
            End While
            Dim store As New CrmStore(dbFile)
            If sql IsNot Nothing Then
                Try
                    Dim r = store.RunSql(sql, Nothing)
                    For Each item In r.Results
                        If item.Table Is Nothing Then
                            Console.WriteLine("(" & item.RowCount & " row(s) affected)")
                        Else
                            Dim cols As New List(Of String)
                            For Each c As DataColumn In item.Table.Columns
                                cols.Add(c.ColumnName)
                            Next
                            Console.WriteLine(String.Join(vbTab, cols))
                            For Each row As DataRow In item.Table.Rows
                                Console.WriteLine(String.Join(vbTab, Array.ConvertAll(row.ItemArray, Function(v) Convert.ToString(v))))
                            Next
                        End If
                    Next
                    Return 0
                Catch ex As Exception
                    Console.Error.WriteLine(ex.Message)
                    Return 1
                End Try
            End If
            Dim server As New TdsServer(store, port)
            server.Start()
            Console.WriteLine("CrmDatabase listening on 127.0.0.1:" & port & ", database " & store.DbFile)
            Threading.Thread.Sleep(Threading.Timeout.Infinite)
            Return 0
        End Function

    End Module

End Namespace
