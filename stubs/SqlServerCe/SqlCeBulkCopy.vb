' Stands in for the bulk-copy library's SqlCeBulkCopy and SqlCeBulkCopyOptions (ErikEJ.SqlCe):
' writes a list of objects into a table of the local cache (a SQLite file, through Mono.Data.Sqlite),
' one row per object, each property into the column of the same name.
Imports System.Data.SqlServerCe

Namespace ErikEJ.SqlCe

    Public Enum SqlCeBulkCopyOptions
        [Default] = 0
    End Enum

    Public Class SqlCeBulkCopy
        Implements IDisposable

        Private ReadOnly _connectionString As String
        Private ReadOnly _connection As SqlCeConnection

        Public Property DestinationTableName As String

        Public Sub New(connectionString As String, options As SqlCeBulkCopyOptions)
            _connectionString = connectionString
        End Sub

        ''' <summary>Writes on an open connection, inside its transaction, which the caller commits.</summary>
        Public Sub New(connection As SqlCeConnection, options As SqlCeBulkCopyOptions, transaction As SqlCeTransaction)
            _connection = connection
        End Sub

        ''' <summary>
        ''' Inserts every item in one transaction. The table's auto-numbered key (an INTEGER PRIMARY
        ''' KEY) is left to the database, as identity values are by default; properties with no
        ''' column of their name, and columns with no property, are left out.
        ''' </summary>
        Public Sub WriteToServer(Of T)(items As IEnumerable(Of T))
            If _connection IsNot Nothing Then
                Write(_connection, items)
                Return
            End If
            Using cn As New SqlCeConnection(_connectionString)
                cn.Open()
                Using tx = cn.BeginTransaction()
                    Write(cn, items)
                    tx.Commit()
                End Using
            End Using
        End Sub

        Private Sub Write(Of T)(cn As SqlCeConnection, items As IEnumerable(Of T))
            Dim columns As New List(Of String)
            Using info = cn.Sqlite.CreateCommand()
                info.CommandText = "PRAGMA table_info([" & DestinationTableName & "])"
                Using r = info.ExecuteReader()
                    While r.Read()
                        If Not (CLng(r("pk")) = 1 AndAlso CStr(r("type")).ToUpper() = "INTEGER") Then columns.Add(CStr(r("name")).ToUpper())
                    End While
                End Using
            End Using
            Dim props As New List(Of Reflection.PropertyInfo)
            For Each p In GetType(T).GetProperties()
                If columns.Contains(p.Name.ToUpper()) Then props.Add(p)
            Next
            Dim names As New List(Of String), marks As New List(Of String)
            For i = 0 To props.Count - 1
                names.Add("[" & props(i).Name & "]")
                marks.Add("@p" & i)
            Next
            Using cmd = cn.Sqlite.CreateCommand()
                cmd.CommandText = "INSERT INTO [" & DestinationTableName & "] (" & String.Join(", ", names) & ") VALUES (" & String.Join(", ", marks) & ")"
                For i = 0 To props.Count - 1
                    cmd.Parameters.Add(New SqliteParameter(marks(i)))
                Next
                For Each item In items
                    For i = 0 To props.Count - 1
                        cmd.Parameters(i).Value = SqlCeDialect.ToDbValue(props(i).GetValue(item))
                    Next
                    cmd.ExecuteNonQuery()
                Next
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
