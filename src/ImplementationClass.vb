''' <summary>
''' MarshalByRefObject makes remote callers run HandleXML inside the add-in process.
''' </summary>
Class ImplementationClass
    Inherits MarshalByRefObject
    Implements SharedInterface.ISharedInterface

    Private Const WM_USER As Integer = &H400 'below is a list of WM_USER's

    Private Const WM_MYMESSAGES1 As Integer = WM_USER + 1001

    ' The XML of each call, oldest first. Message 1 takes one per message (TakeNextXML).
    Private Shared ReadOnly s_XMLQueue As New Queue(Of String)
    Public Function HandleXML(ByVal XMLString As String) As String Implements SharedInterface.ISharedInterface.HandleXML
        ' The XML is queued before the message is sent, so it is in place when the message is
        ' handled.
        SyncLock s_XMLQueue
            s_XMLQueue.Enqueue(XMLString)
        End SyncLock

        Dim obj As AddinModule = AddinModule.CurrentInstance
        obj.SendMessage(WM_MYMESSAGES1, IntPtr.Zero, IntPtr.Zero)

        Return "OK"
    End Function

    ''' <summary>
    ''' Puts the oldest queued XML in s_IPCXMLString. With nothing queued (the support console sets
    ''' the field itself) the field stays as it is.
    ''' </summary>
    Friend Shared Sub TakeNextXML()
        SyncLock s_XMLQueue
            If s_XMLQueue.Count > 0 Then AddinModule.s_IPCXMLString = s_XMLQueue.Dequeue()
        End SyncLock
    End Sub

End Class
