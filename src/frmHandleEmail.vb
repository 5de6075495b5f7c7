''' <summary>
''' A form class declared with no members or event handlers.
''' </summary>
Public Class frmHandleEmail

End Class
