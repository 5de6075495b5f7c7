''' <summary>
''' One open instance per form: the opener creates the form here when the slot is empty, and the
''' form's Dispose puts Nothing back.
''' </summary>
Public Class SingletonForms
    Public Shared frmHelp As frmHelp
    Public Shared frmDummy As frmDummy
    Public Shared frmJxRoutes As frmJxRoutes
End Class
