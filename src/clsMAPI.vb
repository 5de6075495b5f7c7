Imports Microsoft.Office.Interop

''' <summary>
''' The MAPI helpers the add-in uses when Outlook is not 64-bit (and for Outlook "2003"
''' attachments). Each member reads the same MAPI properties as clsPropAccessor, so it hands on to it.
''' </summary>
Public Class clsMAPI
    Private m_PropAccessor As New clsPropAccessor

    Public Function IsSentItem(ByVal Item As Microsoft.Office.Interop.Outlook.MailItem) As Boolean
        Return m_PropAccessor.IsSentItem(Item)
    End Function

    ''' <summary>
    ''' Sets the item's read-receipt request to value and returns what it was before.
    ''' </summary>
    Public Function HandleEmail_ReadReceipt(ByVal item As Microsoft.Office.Interop.Outlook._MailItem, ByVal value As Boolean) As Boolean
        Return m_PropAccessor.HandleEmail_ReadReceipt(item, value)
    End Function

    Public Function HandleEmail_AttachmentFileName(ByVal item As Microsoft.Office.Interop.Outlook._MailItem, ByVal SaveEmbedded As Boolean, ByVal UseAttachmentHiddenFlag As Boolean) As Dictionary(Of Integer, String)
        Return m_PropAccessor.HandleEmail_AttachmentFileName(item, SaveEmbedded, UseAttachmentHiddenFlag)
    End Function
End Class
