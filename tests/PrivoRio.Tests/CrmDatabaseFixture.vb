' Starts the CRM database stand-in (stubs/CrmDatabase) inside the test process: a new SQLite file with
' the CRM schema, its TDS listener on a free loopback port, and the connection string the add-in reads
' from Configuration.xml (AddinModule.s_ConnectionString). Test classes that talk to the CRM's SQL
' Server join the "CrmDatabase" collection, share one server and run one at a time.
Imports CrmDatabase

Public Class CrmDatabaseFixture
    Implements IDisposable

    Public ReadOnly Store As CrmStore
    Public ReadOnly ConnectionString As String
    Private ReadOnly m_Server As TdsServer
    Private ReadOnly m_DbFile As String

    Public Sub New()
        m_DbFile = Path.Combine(Path.GetTempPath(), "crm-" & Guid.NewGuid().ToString("N") & ".db")
        Store = New CrmStore(m_DbFile)
        m_Server = New TdsServer(Store, 0)
        m_Server.Start()
        ConnectionString = "Data Source=127.0.0.1," & m_Server.Port & ";Initial Catalog=CRM;User ID=crm;Password=crm;Encrypt=False"
    End Sub

    ''' <summary>Runs SQL straight on the database (to store rows or read them back) and returns its
    ''' last result set, or Nothing when it has none. Values are given as "@Name", value pairs.</summary>
    Public Function Sql(text As String, ParamArray nameValues As Object()) As DataTable
        Return Sql(Store, text, nameValues)
    End Function

    ''' <summary>Runs an INSERT and returns the new row's ID.</summary>
    Public Function Insert(text As String, ParamArray nameValues As Object()) As Long
        Return Insert(Store, text, nameValues)
    End Function

    ''' <summary>Sql on the given CRM file (the cloud service stand-in's too).</summary>
    Friend Shared Function Sql(crm As CrmStore, text As String, nameValues As Object()) As DataTable
        Dim values As New Dictionary(Of String, Object)
        For i As Integer = 0 To nameValues.Length - 2 Step 2
            values(CStr(nameValues(i))) = nameValues(i + 1)
        Next
        Dim r = crm.RunSql(text, values)
        If r.DataSet.Tables.Count = 0 Then Return Nothing
        Return r.DataSet.Tables(r.DataSet.Tables.Count - 1)
    End Function

    Friend Shared Function Insert(crm As CrmStore, text As String, nameValues As Object()) As Long
        Return CLng(Sql(crm, text & "; SELECT last_insert_rowid() AS ID", nameValues).Rows(0)(0))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Server.Stop()
        Try
            File.Delete(m_DbFile)
        Catch
        End Try
    End Sub
End Class

<CollectionDefinition("CrmDatabase")>
Public Class CrmDatabaseCollection
    Implements ICollectionFixture(Of CrmDatabaseFixture)
End Class
