' Stands in for SQL Server Compact's SqlCeDataReader and SqlCeDataAdapter (System.Data.SqlServerCe),
' reading through Mono.Data.Sqlite.

Namespace System.Data.SqlServerCe

    ''' <summary>
    ''' Unlike the real SqlCeDataReader, which derives from DbDataReader and can be disposed, this
    ''' stub is not IDisposable; only Close ends it.
    ''' </summary>
    Public Class SqlCeDataReader
        Private ReadOnly _command As SqliteCommand
        Private ReadOnly _reader As SqliteDataReader

        Friend Sub New(command As SqliteCommand, reader As SqliteDataReader)
            _command = command
            _reader = reader
        End Sub

        Public Function Read() As Boolean
            Return _reader.Read()
        End Function

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Return _reader(name)
            End Get
        End Property

        Public Sub Close()
            _reader.Close()
            _command.Dispose()
        End Sub
    End Class

    ''' <summary>Fills a DataSet with one table named "Table" from its select command.</summary>
    Public Class SqlCeDataAdapter
        Implements IDisposable

        Private ReadOnly _command As SqlCeCommand

        Public Sub New(selectCommand As SqlCeCommand)
            _command = selectCommand
        End Sub

        Public Function Fill(dataSet As DataSet) As Integer
            Using cmd = _command.ToSqlite(), adapter As New SqliteDataAdapter(cmd)
                Try
                    Return adapter.Fill(dataSet)
                Catch ex As SqliteException
                    Throw New SqlCeException(ex.Message, ex)
                End Try
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
