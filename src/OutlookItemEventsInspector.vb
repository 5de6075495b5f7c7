' Handles Outlook item events for an inspector through the Add-in Express base class. Only Reply,
' ReplyAll and Forward call anything: each passes the newly created item to HandleEmail, whose
' body is empty. ProcessUnload disconnects and disposes the handler. Every other override leaves
' its event alone and never sets its cancel argument, so Outlook goes ahead as usual.
Imports Microsoft.Office.Interop
Imports System.Windows.Forms
Imports AddinExpress.MSO

Public Class OutlookItemEventsInspector
    Inherits ADXOutlookItemEvents
    ''' <summary>
    ''' Uses the logger held by AddinModule instead of creating its own.
    ''' </summary>
    Private MyDebug As Debug = AddinModule.MyDebug

    ''' <summary>
    ''' The add-in module passed in is given to the base constructor unchanged.
    ''' </summary>
    Sub New(ByVal ADXModule As ADXAddinModule)
        MyBase.New(ADXModule)
    End Sub


    Public Overrides Sub ProcessAttachmentAdd(ByVal Attachment As Object)


    End Sub


    Public Overrides Sub ProcessAttachmentRead(ByVal Attachment As Object)


    End Sub


    Public Overrides Sub ProcessBeforeAttachmentSave(ByVal Attachment As Object, ByVal E As AddinExpress.MSO.ADXCancelEventArgs)


    End Sub


    Public Overrides Sub ProcessBeforeCheckNames(ByVal E As AddinExpress.MSO.ADXCancelEventArgs)


    End Sub


    Public Overrides Sub ProcessClose(ByVal E As AddinExpress.MSO.ADXCancelEventArgs)


    End Sub


    Public Overrides Sub ProcessCustomAction(ByVal Action As Object, ByVal Response As Object, ByVal E As AddinExpress.MSO.ADXCancelEventArgs)


    End Sub


    Public Overrides Sub ProcessCustomPropertyChange(ByVal Name As String)


    End Sub

    ''' <summary>
    ''' Forward, Reply and ReplyAll all pass the new response item, not the item being answered, to
    ''' HandleEmail.
    ''' </summary>
    Public Overrides Sub ProcessForward(ByVal Forward As Object, ByVal E As AddinExpress.MSO.ADXCancelEventArgs)
        HandleEmail(Forward)

    End Sub

    Public Overrides Sub ProcessOpen(ByVal E As AddinExpress.MSO.ADXCancelEventArgs)


    End Sub


    Public Overrides Sub ProcessPropertyChange(ByVal Name As String)


    End Sub


    Public Overrides Sub ProcessRead()


    End Sub

    Public Overrides Sub ProcessReply(ByVal Response As Object, ByVal E As AddinExpress.MSO.ADXCancelEventArgs)
        HandleEmail(Response)

    End Sub

    Public Overrides Sub ProcessReplyAll(ByVal Response As Object, ByVal E As AddinExpress.MSO.ADXCancelEventArgs)
        HandleEmail(Response)
    End Sub

    Public Overrides Sub ProcessSend(ByVal E As AddinExpress.MSO.ADXCancelEventArgs)


    End Sub

    Public Overrides Sub ProcessWrite(ByVal E As AddinExpress.MSO.ADXCancelEventArgs)


    End Sub

    Public Overrides Sub ProcessBeforeDelete(ByVal Item As Object, ByVal E As AddinExpress.MSO.ADXCancelEventArgs)


    End Sub


    Public Overrides Sub ProcessAttachmentRemove(ByVal ByValAttachment As Object)


    End Sub


    Public Overrides Sub ProcessBeforeAttachmentAdd(ByVal Attachment As Object, ByVal E As AddinExpress.MSO.ADXCancelEventArgs)


    End Sub


    Public Overrides Sub ProcessBeforeAttachmentPreview(ByVal Attachment As Object, ByVal E As AddinExpress.MSO.ADXCancelEventArgs)


    End Sub

    Public Overrides Sub ProcessBeforeAttachmentRead(ByVal Attachment As Object, ByVal E As AddinExpress.MSO.ADXCancelEventArgs)


    End Sub

    Public Overrides Sub ProcessBeforeAttachmentWriteToTempFile(ByVal Attachment As Object, ByVal E As AddinExpress.MSO.ADXCancelEventArgs)


    End Sub

    ''' <summary>
    ''' Disconnects and disposes only while still connected, so a second unload call does nothing.
    ''' </summary>
    Public Overrides Sub ProcessUnload()
        If Me.IsConnected Then
            RemoveConnection()
            Dispose()
        End If
    End Sub


    Public Overrides Sub ProcessBeforeAutoSave(ByVal E As AddinExpress.MSO.ADXCancelEventArgs)


    End Sub

    ''' <summary>
    ''' Takes Object because the reply and forward events pass the new item untyped.
    ''' </summary>
    Private Sub HandleEmail(ByVal ThisItem As Object)

    End Sub


End Class
