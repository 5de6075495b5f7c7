' Stands in for SQL Server Compact's SqlCeCommand, SqlCeParameterCollection and SqlCeParameter
' (System.Data.SqlServerCe): the command text is rewritten into SQLite's dialect (SqlCeDialect.vb)
' and run by Mono.Data.Sqlite on the connection's file.

Namespace System.Data.SqlServerCe

    ''' <summary>A text command; its parameters are matched to the text by SqlCeDialect.</summary>
    Public Class SqlCeCommand
        Implements IDisposable

        Private ReadOnly _connection As SqlCeConnection
        Private ReadOnly _transaction As SqlCeTransaction

        Public Property CommandText As String
        Public Property CommandType As CommandType = CommandType.Text
        Public ReadOnly Property Parameters As New SqlCeParameterCollection

        Public Sub New(commandText As String, connection As SqlCeConnection)
            Me.CommandText = commandText
            _connection = connection
        End Sub

        Public Sub New(commandText As String, connection As SqlCeConnection, transaction As SqlCeTransaction)
            Me.New(commandText, connection)
            _transaction = transaction
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Using cmd = ToSqlite()
                Try
                    Return cmd.ExecuteNonQuery()
                Catch ex As SqliteException
                    Throw New SqlCeException(ex.Message, ex)
                End Try
            End Using
        End Function

        Public Function ExecuteReader() As SqlCeDataReader
            Dim cmd = ToSqlite()
            Try
                Return New SqlCeDataReader(cmd, cmd.ExecuteReader())
            Catch ex As SqliteException
                cmd.Dispose()
                Throw New SqlCeException(ex.Message, ex)
            End Try
        End Function

        ''' <summary>A SQLite command holding the rewritten text, its placeholders bound in order.</summary>
        Friend Function ToSqlite() As SqliteCommand
            Dim values As New List(Of Object)
            Dim cmd = _connection.Sqlite.CreateCommand()
            If _transaction IsNot Nothing Then cmd.Transaction = _transaction.Sqlite
            cmd.CommandText = SqlCeDialect.ToSqlite(CommandText, Parameters, values)
            For i = 0 To values.Count - 1
                cmd.Parameters.Add(New SqliteParameter("@p" & i, values(i)))
            Next
            Return cmd
        End Function
    End Class

    Public Class SqlCeParameterCollection
        Friend ReadOnly Items As New List(Of SqlCeParameter)

        Public Function AddWithValue(parameterName As String, value As Object) As SqlCeParameter
            Dim p As New SqlCeParameter With {.ParameterName = parameterName, .Value = value}
            Items.Add(p)
            Return p
        End Function

        ''' <summary>The value is stored as what it is (a Byte() for Image), so the type is not kept.</summary>
        Public Function Add(parameterName As String, type As SqlDbType) As SqlCeParameter
            Return AddWithValue(parameterName, Nothing)
        End Function
    End Class

    Public Class SqlCeParameter
        Public Property ParameterName As String
        Public Property Value As Object
    End Class

End Namespace
