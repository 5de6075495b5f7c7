' Stands in for Outlook's MailItem (Microsoft.Office.Interop.Outlook): body and HTML body, recipients,
' sender, sent/received times, Send (ItemSend, then Sent Items) and Reply.
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Outlook

    Public Class _MailItem
        Inherits StoreItem

        Friend Overrides ReadOnly Property ItemType As OlItemType
            Get
                Return OlItemType.olMailItem
            End Get
        End Property

        Friend Overrides ReadOnly Property KindCaption As String
            Get
                Return "Message"
            End Get
        End Property

        Friend Overrides ReadOnly Property HomeFolder As OlDefaultFolders
            Get
                Return OlDefaultFolders.olFolderDrafts
            End Get
        End Property

        Public ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olMail
            End Get
        End Property

        Public ReadOnly Property MessageClass As String
            Get
                ' This is fixed and read-only in this stub, while Outlook's MessageClass can be
                ' set and items in a mail folder may carry other classes.
                Return "IPM.Note"
            End Get
        End Property

        Public ReadOnly Property Recipients As Recipients
            Get
                Return RecipientList
            End Get
        End Property

        Public Property BodyFormat As OlBodyFormat
            Get
                Return CType(CInt(If(GetProp("BodyFormat"), OlBodyFormat.olFormatPlain)), OlBodyFormat)
            End Get
            Set(value As OlBodyFormat)
                If value = OlBodyFormat.olFormatHTML AndAlso GetProp("HTMLBody") Is Nothing Then SetProp("HTMLBody", TextToHtml(Body))
                SetProp("BodyFormat", CInt(value))
            End Set
        End Property

        ''' <summary>Setting the text body of an HTML mail replaces its HTML with that text.</summary>
        Public Overrides Property Body As String
            Get
                Return Text("Body")
            End Get
            Set(value As String)
                SetProp("Body", value)
                If BodyFormat = OlBodyFormat.olFormatHTML Then SetProp("HTMLBody", TextToHtml(value))
            End Set
        End Property

        ''' <summary>Setting the HTML makes the mail an HTML mail and its text body the HTML's text.</summary>
        Public Property HTMLBody As String
            Get
                If GetProp("HTMLBody") Is Nothing Then Return TextToHtml(Body)
                Return Text("HTMLBody")
            End Get
            Set(value As String)
                SetProp("HTMLBody", value)
                SetProp("BodyFormat", CInt(OlBodyFormat.olFormatHTML))
                SetProp("Body", HtmlToText(value))
            End Set
        End Property

        Friend Shared Function TextToHtml(text As String) As String
            Return "<html><body>" & Net.WebUtility.HtmlEncode(If(text, "")).Replace(vbCrLf, "<br>").Replace(vbLf, "<br>") & "</body></html>"
        End Function

        Friend Shared Function HtmlToText(html As String) As String
            Dim s = Regex.Replace(If(html, ""), "<(head|style|script)[^>]*>.*?</\1>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            s = Regex.Replace(s, "<br\s*/?>|</p>|</div>", vbCrLf, RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "<[^>]*>", "")
            Return Net.WebUtility.HtmlDecode(s).Trim()
        End Function

        Public Property [To] As String
            Get
                Return RecipientList.Names(OlMailRecipientType.olTo)
            End Get
            Set(value As String)
                RecipientList.SetNames(OlMailRecipientType.olTo, value)
            End Set
        End Property

        Public Property CC As String
            Get
                Return RecipientList.Names(OlMailRecipientType.olCC)
            End Get
            Set(value As String)
                RecipientList.SetNames(OlMailRecipientType.olCC, value)
            End Set
        End Property

        Public Property BCC As String
            Get
                Return RecipientList.Names(OlMailRecipientType.olBCC)
            End Get
            Set(value As String)
                RecipientList.SetNames(OlMailRecipientType.olBCC, value)
            End Set
        End Property

        Public ReadOnly Property SenderName As String
            Get
                Return Text("SenderName")
            End Get
        End Property

        Public ReadOnly Property SenderEmailAddress As String
            Get
                Return Text("SenderEmailAddress")
            End Get
        End Property

        Public ReadOnly Property SenderEmailType As String
            Get
                Return If(GetProp("SenderEmailAddress") Is Nothing, "", Sender.Type)
            End Get
        End Property

        Public ReadOnly Property Sender As AddressEntry
            Get
                If GetProp("SenderEmailAddress") Is Nothing Then Return Nothing
                Return If(Store.ExchangeEntry(SenderEmailAddress), New AddressEntry(SenderName, SenderEmailAddress))
            End Get
        End Property

        Public ReadOnly Property ReceivedTime As Date
            Get
                Return DateProp("ReceivedTime")
            End Get
        End Property

        Public ReadOnly Property SentOn As Date
            Get
                Return DateProp("SentOn")
            End Get
        End Property

        Public ReadOnly Property Sent As Boolean
            Get
                Return Flag("Sent")
            End Get
        End Property

        Public Property UnRead As Boolean
            Get
                Return Flag("UnRead")
            End Get
            Set(value As Boolean)
                SetProp("UnRead", value)
            End Set
        End Property

        Public Property ReadReceiptRequested As Boolean
            Get
                Return Flag("ReadReceiptRequested")
            End Get
            Set(value As Boolean)
                SetProp("ReadReceiptRequested", value)
            End Set
        End Property

        Public Property DeleteAfterSubmit As Boolean
            Get
                Return Flag("DeleteAfterSubmit")
            End Get
            Set(value As Boolean)
                SetProp("DeleteAfterSubmit", value)
            End Set
        End Property

        Public Property SaveSentMessageFolder As MAPIFolder
            Get
                Dim id = GetProp("SaveSentMessageFolder")
                If id IsNot Nothing Then Return Store.FindFolder(CStr(id))
                Return Store.DefaultFolder(OlDefaultFolders.olFolderSentMail)
            End Get
            Set(value As MAPIFolder)
                SetProp("SaveSentMessageFolder", If(value Is Nothing, Nothing, value.EntryID))
            End Set
        End Property

        ''' <summary>PR_MESSAGE_FLAGS: read (1), unsent (8), has attachments (16).</summary>
        Friend ReadOnly Property MessageFlags As Integer
            Get
                Return If(UnRead, 0, 1) Or If(Sent, 0, 8) Or If(AttachmentList.Count > 0, 16, 0)
            End Get
        End Property

        Friend Overrides Function MappedName(key As String) As String
            Select Case key
                Case "tag:1013" : Return "HTMLBody"
                Case "tag:0E06" : Return "ReceivedTime"
                Case "tag:0039" : Return "SentOn"
                Case "tag:0C1A", "tag:0042" : Return "SenderName"
                Case "tag:0C1F", "tag:0065" : Return "SenderEmailAddress"
                Case "tag:0E1D" : Return "Subject"
                Case "tag:0E04" : Return "To"
                Case "tag:0E03" : Return "CC"
                Case "tag:0023", "tag:0029" : Return "ReadReceiptRequested"
                Case "tag:0E07" : Return "MessageFlags"
            End Select
            Return MyBase.MappedName(key)
        End Function

        ''' <summary>
        ''' Resolves the recipients, raises ItemSend (a handler may cancel), then marks the mail sent by the current user and
        ''' files it in its SaveSentMessageFolder (Sent Items); a copy addressed to the user arrives in
        ''' the Inbox.
        ''' </summary>
        Public Sub Send()
            If RecipientList.Count = 0 Then Throw New System.Runtime.InteropServices.COMException("There must be at least one name or contact group in the To, Cc, or Bcc box.", &H80004005)
            If Not RecipientList.ResolveAll() Then Throw New System.Runtime.InteropServices.COMException("Outlook does not recognize one or more names.", &H80004005)
            If Store.App.OnItemSend(Me) Then Return
            If ItemInspector IsNot Nothing Then ItemInspector.Close(OlInspectorClose.olDiscard)
            ' Here the whole send happens before Send returns: the mail is marked sent, filed and,
            ' when addressed to the user, delivered at once. Outlook places the mail in the
            ' Outbox, and its transport sends and files it afterwards.
            Dim target = SaveSentMessageFolder
            SetProp("Sent", True)
            SetProp("SentOn", Now)
            SetProp("ReceivedTime", Now)
            SetProp("UnRead", False)
            SetProp("SenderName", Store.UserName)
            SetProp("SenderEmailAddress", Store.UserAddress)
            SetProp("tag:0E0A", Text("EntryID"))
            Dim toSelf = RecipientList.List.Any(Function(r) String.Equals(r.Address, Store.UserAddress, StringComparison.OrdinalIgnoreCase))
            If toSelf Then
                Dim copy = CType(Store.LoadItem(Store.SaveItem(Me)), MailItem)
                copy.Props.Remove("EntryID")
                copy.Props.Remove("tag:0E0A")
                copy.Folder = Nothing
                Store.App.DeliverItem(copy)
            End If
            If DeleteAfterSubmit Then
                RemoveFromStore()
            ElseIf Folder Is Nothing Then
                Folder = target
                Save()
            Else
                Move(target)
            End If
        End Sub

        ''' <summary>A new reply addressed to the sender.</summary>
        Public Function Reply() As MailItem
            ' The reply carries only the "RE: " subject and the sender as recipient, while
            ' Outlook's Reply also quotes the original message in the body.
            Dim r = CType(Store.NewItem(OlItemType.olMailItem, Nothing), MailItem)
            r.Subject = "RE: " & Subject
            If GetProp("SenderEmailAddress") IsNot Nothing Then
                Dim rec = r.Recipients.Add(If(SenderName <> "", SenderName, SenderEmailAddress))
                rec.Address = SenderEmailAddress
                rec.Resolved = True
            End If
            Return r
        End Function
    End Class

    Public Class MailItem
        Inherits _MailItem
    End Class

End Namespace
