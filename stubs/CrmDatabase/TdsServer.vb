' Stands in for SQL Server's network side: a TDS 7.x listener on 127.0.0.1 for System.Data.SqlClient.
Namespace CrmDatabase
    Public Class TdsServer
        Private ReadOnly m_Store As CrmStore
        Private ReadOnly m_Port As Integer
        Public Sub New(store As CrmStore, port As Integer)
            m_Store = store : m_Port = port
        End Sub
        Public Sub Start()
        End Sub
    End Class
End Namespace
