' Stands in for SQL Server Compact's SqlCeConnection, SqlCeTransaction and SqlCeException (System.Data.SqlServerCe):
' the local cache file is a SQLite database here, opened with Mono.Data.Sqlite.
Imports System.Data.Common

Namespace System.Data.SqlServerCe

    ''' <summary>
    ''' Opens the file named by DataSource (or Data Source) in a Compact connection string. As with
    ''' the Compact engine the file must already exist. Where the system separates folders with "/",
    ''' the backslashes of the add-in's paths become slashes.
    ''' </summary>
    Public Class SqlCeConnection
        Implements IDisposable

        Friend ReadOnly Sqlite As SqliteConnection

        Public Sub New(connectionString As String)
            Dim given As New DbConnectionStringBuilder With {.ConnectionString = connectionString}
            Dim file As String = ""
            If given.ContainsKey("DataSource") Then file = CStr(given("DataSource"))
            If given.ContainsKey("Data Source") Then file = CStr(given("Data Source"))
            If IO.Path.DirectorySeparatorChar = "/"c Then file = file.Replace("\"c, "/"c)
            Dim target As New DbConnectionStringBuilder
            target("Data Source") = file
            target("FailIfMissing") = "True"
            Sqlite = New SqliteConnection(target.ConnectionString)
        End Sub

        Public Sub Open()
            Try
                Sqlite.Open()
            Catch ex As SqliteException
                Throw New SqlCeException(ex.Message, ex)
            End Try
        End Sub

        Public Sub Close()
            Sqlite.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Sqlite.Dispose()
        End Sub

        Public Function CreateCommand() As SqlCeCommand
            Return New SqlCeCommand("", Me)
        End Function

        Public Function BeginTransaction() As SqlCeTransaction
            Return New SqlCeTransaction(Sqlite.BeginTransaction())
        End Function
    End Class

    ''' <summary>A transaction on one connection; disposed uncommitted, it is rolled back.</summary>
    Public Class SqlCeTransaction
        Implements IDisposable

        Friend ReadOnly Sqlite As SqliteTransaction

        Friend Sub New(transaction As SqliteTransaction)
            Sqlite = transaction
        End Sub

        Public Sub Commit()
            Sqlite.Commit()
        End Sub

        Public Sub Rollback()
            Sqlite.Rollback()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Sqlite.Dispose()
        End Sub
    End Class

    ''' <summary>An error from the database, or a parameter the command text names but was not given.</summary>
    Public Class SqlCeException
        Inherits DbException

        Friend Sub New(message As String, inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

End Namespace
