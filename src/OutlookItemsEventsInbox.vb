''' <summary>
''' All three item events are empty, so items added, changed or removed in this folder are not
''' handled.
''' </summary>
Public Class OutlookItemsEventsInbox
    Inherits AddinExpress.MSO.ADXOutlookItemsEvents

    '****Avoid duplicate email reads from the same message - BUG 3044****
    Dim m_LastEmailEntryID As String = ""
    '****Avoid duplicate email reads from the same message - BUG 3044****

    Public Sub New(ByVal ADXModule As AddinExpress.MSO.ADXAddinModule)
        MyBase.New(ADXModule)
    End Sub

    Public Overrides Sub ProcessItemAdd(ByVal Item As Object)

    End Sub

    Public Overrides Sub ProcessItemChange(ByVal Item As Object)

    End Sub

    Public Overrides Sub ProcessItemRemove()

    End Sub

End Class
