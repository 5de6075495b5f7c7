' Reads and writes MAPI properties on Outlook items through each item's PropertyAccessor. The
' accessor is fetched by late-bound reflection and released with Marshal.ReleaseComObject after
' use. GetMapiProperty builds the proptag schema name from a hex tag string and returns Nothing on
' any failure. The public helpers turn that into an SMTP address, a sent-item test, a read-receipt
' flag, attachment file names and an appointment owner. Appointment extended properties are named
' properties under the namespace held in jxExtended.
Imports Microsoft.Office.Interop

Public Class clsPropAccessor
    ''' <summary>
    ''' Namespace GUID that the appointment extended-property methods use to build property names.
    ''' </summary>
    Dim jxExtended As String = "9DAEBA13-C9B8-4027-9E60-4C02423F12FA"


    Public Function GetSMTPAddress(ByVal Item As Microsoft.Office.Interop.Outlook.AddressEntry) As String
        Dim OLAddress As String = Item.Address
        Dim PA As Object = GetType(Outlook.AddressEntry).InvokeMember("PropertyAccessor", System.Reflection.BindingFlags.GetProperty, Nothing, Item, Nothing)
        ' The accessor is released before the value is read, so a missing property, which the
        ' callers catch to keep the raw address, does not leave it held.
        Dim SMTPAddress As Object = GetMapiProperty(PA, MAPIPA.PR_SMTP_ADDRESS)
        Marshal.ReleaseComObject(PA)
        Return SMTPAddress.ToString
    End Function
    ''' <summary>
    ''' An item counts as sent when PR_SENTMAIL_ENTRYID can be read; any read failure counts as not
    ''' sent.
    ''' </summary>
    Public Function IsSentItem(ByVal Item As Microsoft.Office.Interop.Outlook.MailItem) As Boolean
        Dim ReturnValue As Boolean = False
        Dim PA As Object = GetType(Outlook.MailItem).InvokeMember("PropertyAccessor", System.Reflection.BindingFlags.GetProperty, Nothing, Item, Nothing)
        If GetMapiProperty(PA, MAPIPA.PR_SENTMAIL_ENTRYID) IsNot Nothing Then
            ReturnValue = True
        End If
        Marshal.ReleaseComObject(PA)
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Returns the previous read-receipt flag, or False if it cannot be read, and then writes
    ''' value. Calling again with the returned value restores the original setting.
    ''' </summary>
    Public Function HandleEmail_ReadReceipt(ByVal item As Microsoft.Office.Interop.Outlook._MailItem, ByVal value As Boolean)
        Dim PA As Object = GetType(Outlook._MailItem).InvokeMember("PropertyAccessor", System.Reflection.BindingFlags.GetProperty, Nothing, item, Nothing)
        Dim ReturnValue As Boolean = CBool(If(GetMapiProperty(PA, MAPIPA.PR_READ_RECEIPT_REQUESTED), False))
        PA.GetType.InvokeMember("SetProperty", System.Reflection.BindingFlags.InvokeMethod, Nothing, PA, New Object() {"http://schemas.microsoft.com/mapi/proptag/" + MAPIPA.PR_READ_RECEIPT_REQUESTED, value})
        Marshal.ReleaseComObject(PA)
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Keys are the 1-based attachment indexes. Embedded attachments are left out unless
    ''' SaveEmbedded is True, so with three attachments where the second is inline, the keys are 1
    ''' and 3.
    ''' </summary>
    Public Function HandleEmail_AttachmentFileName(ByVal item As Microsoft.Office.Interop.Outlook._MailItem, ByVal SaveEmbedded As Boolean, ByVal UseAttachmentHiddenFlag As Boolean) As Dictionary(Of Integer, String)
        Dim MyDictonary As New Dictionary(Of Integer, String)
        Dim Attachments As Outlook.Attachments = item.Attachments
        Dim Attachment As Outlook.Attachment = Nothing
        For i As Integer = 1 To Attachments.Count Step 1
            Attachment = Attachments.Item(i)
            Dim strAttachmentFileName As String = ""
            If SaveEmbedded = True OrElse Not IsAttachmentEmbedded(Attachment) Then
                strAttachmentFileName = GetAttachmentFileName(Attachment)
                MyDictonary.Add(i, strAttachmentFileName)
            End If
        Next
        Marshal.ReleaseComObject(Attachments)
        If Attachment IsNot Nothing Then
            Marshal.ReleaseComObject(Attachment)
        End If
        Return MyDictonary
    End Function
    Private Function GetAttachmentFileName(ByVal att As Outlook.Attachment) As String
        Dim strFileName As String = ""
        Dim PA As Object = GetType(Outlook.Attachment).InvokeMember("PropertyAccessor", System.Reflection.BindingFlags.GetProperty, Nothing, att, Nothing)
        ' The short file name is tried first. The long name is read only when the short one is
        ' empty or unreadable, since Convert.ToString turns Nothing into "".
        strFileName = Convert.ToString(GetMapiProperty(PA, MAPIPA.PR_ATTACH_FILENAME))
        If String.IsNullOrEmpty(strFileName) Then
            strFileName = Convert.ToString(GetMapiProperty(PA, MAPIPA.PR_ATTACH_LONGFILENAME))
        End If
        Marshal.ReleaseComObject(PA)
        Return strFileName
    End Function
    ''' <summary>
    ''' Any one of three tests marks the attachment as embedded: a content ID together with a
    ''' content location of the same string type, the rendered-in-body flag, or the storage attach
    ''' method.
    ''' </summary>
    Private Function IsAttachmentEmbedded(ByVal att As Outlook.Attachment) As Boolean
        Dim ReturnValue As Boolean = False
        Dim PA As Object = GetType(Outlook.Attachment).InvokeMember("PropertyAccessor", System.Reflection.BindingFlags.GetProperty, Nothing, att, Nothing)
        Dim PR_ATTACH_CONTENT_ID As String = Convert.ToString(GetMapiProperty(PA, MAPIPA.PR_ATTACH_CONTENT_ID_str))
        Dim PR_ATTACH_CONTENT_ID_W As String = Convert.ToString(GetMapiProperty(PA, MAPIPA.PR_ATTACH_CONTENT_ID_W_str))
        Dim PR_ATTACH_CONTENT_LOCATION As String = Convert.ToString(GetMapiProperty(PA, MAPIPA.PR_ATTACH_CONTENT_LOCATION_str))
        Dim PR_ATTACH_CONTENT_LOCATION_W As String = Convert.ToString(GetMapiProperty(PA, MAPIPA.PR_ATTACH_CONTENT_LOCATION_W_str))
        If (PR_ATTACH_CONTENT_ID <> "" And PR_ATTACH_CONTENT_LOCATION <> "") Or (PR_ATTACH_CONTENT_ID_W <> "" And PR_ATTACH_CONTENT_LOCATION_W <> "") Then
            ReturnValue = True
        End If

        Dim PR_ATTACH_FLAGS As String = Convert.ToString(GetMapiProperty(PA, MAPIPA.PR_ATTACH_FLAGS_str))
        Dim iAttachFlags As Byte = 0
        ' A missing flags value, or one that does not parse as a Byte, leaves 0. A value of 4
        ' gives 4 And 4 = 4, which is True, while 1 gives 1 And 4 = 0.
        Byte.TryParse(PR_ATTACH_FLAGS, iAttachFlags)
        If (iAttachFlags And MAPIPA.PrAttachFlags_ENUM.attRenderedInBody) = MAPIPA.PrAttachFlags_ENUM.attRenderedInBody Then
            ReturnValue = True
        End If

        Dim iMethod As Integer = 0
        ' Only method 6 counts here; method 5, an embedded message, does not mark the attachment.
        Int32.TryParse(Convert.ToString(GetMapiProperty(PA, MAPIPA.PR_ATTACH_METHOD_str)), iMethod)
        If iMethod = MAPIPA.PrAttachMethod_ENUM.afStorage Then
            ReturnValue = True
        End If

        Marshal.ReleaseComObject(PA)
        Return ReturnValue
    End Function

    Public Function GetAppointmentOwner(ByVal item As Microsoft.Office.Interop.Outlook.AppointmentItem) As String
        Dim PA As Object = GetType(Outlook.AppointmentItem).InvokeMember("PropertyAccessor", System.Reflection.BindingFlags.GetProperty, Nothing, item, Nothing)
        ' As in GetSMTPAddress: a missing property still throws, which the caller catches to use
        ' the current user, and the accessor is released first.
        Dim Owner As Object = GetMapiProperty(PA, MAPIPA.PR_SENT_REPRESENTING_EMAIL_ADDRESS)
        Marshal.ReleaseComObject(PA)
        Return Owner.ToString

    End Function
    ''' <summary>
    ''' Writes PropValue as a named property and then reads it back. A failure in either step is
    ''' swallowed, so the caller gets no sign of it.
    ''' </summary>
    Public Sub AddAppointmentExtendedProperty(ByRef Item As Microsoft.Office.Interop.Outlook.AppointmentItem, ByVal PropName As String, ByVal PropValue As Long)
        Try
            'https://msdn.microsoft.com/en-us/library/office/gg251478.aspx
            Dim PA As Object = GetType(Outlook.AppointmentItem).InvokeMember("PropertyAccessor", System.Reflection.BindingFlags.GetProperty, Nothing, Item, Nothing)
            Dim ret As Object = PA.GetType.InvokeMember("SetProperty", System.Reflection.BindingFlags.InvokeMethod, Nothing, PA, New Object() {"http://schemas.microsoft.com/mapi/string/{" + jxExtended + "}/" + PropName, PropValue})
            Marshal.ReleaseComObject(PA)

            Dim TestPropValue As Long = GetAppointmentExtendedProperty(Item, PropName)

        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' PropValue stays Nothing when the property is missing or the call fails, and Nothing converts
    ''' to 0 as Long. A stored value of 0 therefore looks the same as an absent one.
    ''' </summary>
    Public Function GetAppointmentExtendedProperty(ByVal Item As Microsoft.Office.Interop.Outlook.AppointmentItem, ByVal PropName As String) As Long
        Dim PropValue As Object = Nothing
        Try
            Dim PA As Object = GetType(Outlook.AppointmentItem).InvokeMember("PropertyAccessor", System.Reflection.BindingFlags.GetProperty, Nothing, Item, Nothing)
            PropValue = PA.GetType.InvokeMember("GetProperty", System.Reflection.BindingFlags.InvokeMethod, Nothing, PA, New Object() {"http://schemas.microsoft.com/mapi/string/{" + jxExtended + "}/" + PropName})
            Marshal.ReleaseComObject(PA)
        Catch ex As System.Exception

        End Try

        Return PropValue
    End Function
    ''' <summary>
    ''' Adds the proptag schema prefix to a hex tag string such as "0x39FE001E". Any error is
    ''' swallowed, so a missing property and a failed call both give Nothing.
    ''' </summary>
    Private Function GetMapiProperty(ByVal PA As Object, ByVal propertyString As String) As Object
        Dim ReturnValue As Object = Nothing
        Try
            ReturnValue = PA.GetType.InvokeMember("GetProperty", System.Reflection.BindingFlags.InvokeMethod, Nothing, PA, New Object() {"http://schemas.microsoft.com/mapi/proptag/" + propertyString})
        Catch ex As Exception
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Reads a named property from a fixed namespace, with the property name and a type suffix
    ''' added to the path; any error gives Nothing.
    ''' </summary>
    Private Function GetCustomMapiProperty_Long(ByVal PA As Object, ByVal propertyString As String) As Object
        Dim ReturnValue As Object = Nothing
        Try
            ReturnValue = PA.GetType.InvokeMember("GetProperty", System.Reflection.BindingFlags.InvokeMethod, Nothing, PA, New Object() {"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/" + propertyString + "/0000001f"})
        Catch ex As Exception
        End Try
        Return ReturnValue
    End Function

End Class
