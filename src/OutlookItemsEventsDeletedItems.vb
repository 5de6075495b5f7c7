''' <summary>
''' Item events of the Deleted Items folder. All three are empty, so nothing is handled.
''' </summary>
Public Class OutlookItemsEventsDeletedItems
    Inherits AddinExpress.MSO.ADXOutlookItemsEvents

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
