''' <summary>
''' MarshalByRefObject makes remote callers run HandleXML inside the add-in process.
''' </summary>
Class ImplementationClass
    Inherits MarshalByRefObject
    Implements SharedInterface.ISharedInterface

    Private Const WM_USER As Integer = &H400 'below is a list of WM_USER's

    Private Const WM_MYMESSAGES1 As Integer = WM_USER + 1001
    Public Function HandleXML(ByVal XMLString As String) As String Implements SharedInterface.ISharedInterface.HandleXML
        ' The XML is stored before the message is sent, so it is in place when the message is
        ' handled.
        AddinModule.s_IPCXMLString = XMLString

        Dim obj As AddinModule = AddinModule.CurrentInstance
        obj.SendMessage(WM_MYMESSAGES1, IntPtr.Zero, IntPtr.Zero)

        Return "OK"
    End Function

End Class
