' Stands in for Outlook's Application, NameSpace, Explorer, Inspector, Selection and SyncObject
' (Microsoft.Office.Interop.Outlook).
'
' Host-facing members (for the program that plays Outlook):
'   New Application(storeFolder[, userName, userAddress])  opens or creates the mail store kept in
'       storeFolder (store.xml); a restart over the same folder finds the same folders and items.
'       New Application() opens the store of the first Application made in this process (or
'       %TEMP%\OutlookStore when there is none).
'   RaiseStartup() / RaiseQuit() / RaiseSyncStart() / RaiseSyncEnd()   raise Startup, Quit and the
'       SyncObject's SyncStart/SyncEnd (SyncObject is Session.SyncObjects(1)).
'   DeliverMail(senderName, senderAddress, toAddress, subject, body[, htmlBody, attachmentPaths, ccAddress])
'       files a received mail in the Inbox and raises NewMailEx with its EntryID; returns the MailItem.
'       toAddress and ccAddress may each hold several addresses separated by ";": one recipient each.
'       A sender that is a stored Exchange user (Store.vb) arrives with that user's Exchange address.
'   DeliverItem(mail)  the same for a MailItem the host filled itself.
'   Explorer.SetCurrentFolder(folder)   raises Explorer.FolderSwitch.
'   Explorer.SetSelection(items)        raises Explorer.SelectionChange.
'   OpenItem(item)  = item.Display(): makes (or finds) the item's Inspector and raises NewInspector,
'       then raises Inspector.InspectorActivate; Inspector.Close(mode) raises InspectorClose.
'   Inspectors  the open inspectors.   Store  the MAPIFolder at the top of the store.
' Items of a folder raise ItemAdd(Item) / ItemChange(Item) / ItemRemove() on the thread that changed
' them (the add-in files mail on worker threads); MailItem.Send raises ItemSend(Item, Cancel) first.
Imports System.Globalization

Namespace Microsoft.Office.Interop.Outlook

    Public Class _Application
        Friend Store As Store
        Friend m_Session As [NameSpace]
        Friend m_Explorer As Explorer
        Friend ReadOnly m_Inspectors As New List(Of Inspector)
        Friend m_ActiveInspector As Inspector
        Private Shared s_First As _Application

        Public Event Startup()
        Public Event Quit()
        Public Event NewMailEx(EntryIDCollection As String)
        Public Event ItemSend(Item As Object, ByRef Cancel As Boolean)
        ''' <summary>Raised when an item is displayed in a new inspector (host-facing).</summary>
        Public Event NewInspector(Inspector As Inspector)

        Protected Sub New()
            Me.New(If(s_First IsNot Nothing, s_First.Store.Folder, System.IO.Path.Combine(System.IO.Path.GetTempPath(), "OutlookStore")))
        End Sub

        Protected Sub New(storeFolder As String, Optional userName As String = Nothing, Optional userAddress As String = Nothing)
            If s_First IsNot Nothing AndAlso String.Equals(s_First.Store.Folder, storeFolder, StringComparison.OrdinalIgnoreCase) Then
                Store = s_First.Store
            Else
                Store = New Store(storeFolder, userName, userAddress)
            End If
            Store.App = If(Store.App, DirectCast(Me, Application))
            If s_First Is Nothing Then s_First = Me
            m_Session = New [NameSpace](Me)
            m_Explorer = New Explorer(Me)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return Store.App
            End Get
        End Property

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return m_Session
            End Get
        End Property

        Public ReadOnly Property Version As String
            Get
                ' Outlook returns its own installed build number here; this stub always gives this
                ' fixed string.
                Return "16.0.0.0"
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return "Outlook"
            End Get
        End Property

        ''' <summary>
        ''' Type is ignored and the one session is always returned, whereas Outlook supports only
        ''' "MAPI" as the namespace type.
        ''' </summary>
        Public Function GetNamespace(Type As String) As [NameSpace]
            Return m_Session
        End Function

        ''' <summary>
        ''' This stub always returns its single Explorer. Outlook returns Nothing when no explorer
        ''' window is open.
        ''' </summary>
        Public Function ActiveExplorer() As Explorer
            Return Store.App.m_Explorer
        End Function

        Public Function ActiveInspector() As Inspector
            Return Store.App.m_ActiveInspector
        End Function

        ''' <summary>
        ''' This is a plain List, indexed from 0. Outlook's Inspectors collection is indexed from 1.
        ''' </summary>
        Public ReadOnly Property Inspectors As List(Of Inspector)
            Get
                Return Store.App.m_Inspectors
            End Get
        End Property

        Public Function CreateItem(ItemType As OlItemType) As Object
            Return Store.NewItem(ItemType, Nothing)
        End Function

        Public Function CreateItemFromTemplate(TemplatePath As String, Optional InFolder As Object = Nothing) As Object
            Dim item = Store.ReadItemFile(TemplatePath)
            item.Folder = TryCast(InFolder, MAPIFolder)
            Return item
        End Function

        ' ---- host-facing ----

        Public ReadOnly Property RootFolder As MAPIFolder
            Get
                Return Store.Root
            End Get
        End Property

        Public Sub RaiseStartup()
            RaiseEvent Startup()
        End Sub

        Public Sub RaiseQuit()
            RaiseEvent Quit()
        End Sub

        Public Sub RaiseSyncStart()
            m_Session.SyncObjects.Item(1).OnSyncStart()
        End Sub

        Public Sub RaiseSyncEnd()
            m_Session.SyncObjects.Item(1).OnSyncEnd()
        End Sub

        Public Function DeliverMail(senderName As String, senderAddress As String, toAddress As String, subject As String, body As String, Optional htmlBody As String = Nothing, Optional attachmentPaths As IEnumerable(Of String) = Nothing, Optional ccAddress As String = Nothing) As MailItem
            Dim mail = CType(Store.NewItem(OlItemType.olMailItem, Nothing), MailItem)
            mail.SetProp("SenderName", senderName)
            Dim user = Store.ExchangeEntry(senderAddress)
            mail.SetProp("SenderEmailAddress", If(user Is Nothing, senderAddress, user.Address))
            mail.To = toAddress
            mail.CC = ccAddress
            mail.Subject = subject
            If htmlBody IsNot Nothing Then mail.HTMLBody = htmlBody Else mail.Body = body
            If attachmentPaths IsNot Nothing Then
                For Each p In attachmentPaths
                    mail.Attachments.Add(p)
                Next
            End If
            Return DeliverItem(mail)
        End Function

        Public Function DeliverItem(mail As MailItem) As MailItem
            Dim inbox = Store.DefaultFolder(OlDefaultFolders.olFolderInbox)
            If mail.GetProp("SentOn") Is Nothing Then mail.SetProp("SentOn", Now)
            mail.SetProp("ReceivedTime", Now)
            mail.SetProp("Sent", True)
            mail.SetProp("UnRead", True)
            If mail.GetProp("SenderName") Is Nothing Then mail.SetProp("SenderName", mail.GetProp("SenderEmailAddress"))
            mail.Folder = inbox
            mail.Save()
            RaiseEvent NewMailEx(mail.EntryID)
            Return mail
        End Function

        Public Sub OpenItem(item As Object)
            CType(item, StoreItem).Display()
        End Sub

        Friend Function OnItemSend(item As Object) As Boolean
            Dim cancel As Boolean = False
            Store.App.RaiseItemSendEvent(item, cancel)
            Return cancel
        End Function

        Private Sub RaiseItemSendEvent(item As Object, ByRef cancel As Boolean)
            RaiseEvent ItemSend(item, cancel)
        End Sub

        Friend Sub ShowInspector(insp As Inspector)
            Dim host = Store.App
            If Not host.m_Inspectors.Contains(insp) Then
                host.m_Inspectors.Add(insp)
                host.RaiseNewInspector(insp)
            End If
            insp.Activate()
        End Sub

        Private Sub RaiseNewInspector(insp As Inspector)
            RaiseEvent NewInspector(insp)
        End Sub
    End Class

    Public Class Application
        Inherits _Application

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(storeFolder As String, Optional userName As String = Nothing, Optional userAddress As String = Nothing)
            MyBase.New(storeFolder, userName, userAddress)
        End Sub
    End Class

    Public Class _NameSpace
        Friend App As _Application
        Private m_SyncObjects As SyncObjects

        Friend Sub New(app As _Application)
            Me.App = app
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return App.Application
            End Get
        End Property

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return App.Session
            End Get
        End Property

        Public ReadOnly Property Folders As Folders
            Get
                Return App.Store.TopFolders
            End Get
        End Property

        Public ReadOnly Property CurrentUser As Recipient
            Get
                Dim r As New Recipient(Nothing, App.Store.UserName)
                r.Address = App.Store.UserAddress
                r.Resolved = True
                Return r
            End Get
        End Property

        Public ReadOnly Property ExchangeConnectionMode As OlExchangeConnectionMode
            Get
                ' This is a fixed value, so the add-in always sees a session with no Exchange
                ' connection, whatever the store holds.
                Return OlExchangeConnectionMode.olNoExchange
            End Get
        End Property

        Public ReadOnly Property AddressLists As AddressLists
            Get
                Return New AddressLists(App.Store)
            End Get
        End Property

        Public ReadOnly Property SyncObjects As SyncObjects
            Get
                If m_SyncObjects Is Nothing Then m_SyncObjects = New SyncObjects()
                Return m_SyncObjects
            End Get
        End Property

        Public Function GetDefaultFolder(FolderType As OlDefaultFolders) As MAPIFolder
            Return App.Store.DefaultFolder(FolderType)
        End Function

        ''' <summary>
        ''' EntryIDStore is ignored, because this stub has a single store and looks the folder up by
        ''' its EntryID alone; Outlook uses the argument to pick the store.
        ''' </summary>
        Public Function GetFolderFromID(EntryIDFolder As String, Optional EntryIDStore As Object = Nothing) As MAPIFolder
            Dim f = App.Store.FindFolder(EntryIDFolder)
            If f Is Nothing Then Throw New System.Runtime.InteropServices.COMException("The folder could not be found.", &H8004010F)
            Return f
        End Function

        ''' <summary>
        ''' EntryIDStore is ignored here as well, and the item is looked up by its EntryID in the
        ''' one store.
        ''' </summary>
        Public Function GetItemFromID(EntryIDItem As String, Optional EntryIDStore As Object = Nothing) As Object
            Dim item = App.Store.FindItem(EntryIDItem)
            If item Is Nothing Then Throw New System.Runtime.InteropServices.COMException("The item could not be found.", &H8004010F)
            Return item
        End Function

        Public Function CreateRecipient(RecipientName As String) As Recipient
            Return New Recipient(Nothing, RecipientName) With {.Store = App.Store}
        End Function

        ''' <summary>Only the current user's own folders are in this store; anyone else's cannot be opened.</summary>
        Public Function GetSharedDefaultFolder(Recipient As Recipient, FolderType As OlDefaultFolders) As MAPIFolder
            Dim who = If(Recipient.Address, Recipient.Name)
            If String.Equals(who, App.Store.UserAddress, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(who, App.Store.UserName, StringComparison.OrdinalIgnoreCase) Then
                Return GetDefaultFolder(FolderType)
            End If
            Throw New System.Runtime.InteropServices.COMException("Cannot open the shared folder of " & who & ".", &H8004010F)
        End Function
    End Class

    Public Class [NameSpace]
        Inherits _NameSpace

        Friend Sub New(app As _Application)
            MyBase.New(app)
        End Sub
    End Class

    Public Class SyncObjects
        Private ReadOnly m_Sync As New SyncObject()

        ''' <summary>
        ''' This is always 1. Outlook holds one SyncObject per Send/Receive group.
        ''' </summary>
        Public ReadOnly Property Count As Integer
            Get
                Return 1
            End Get
        End Property

        ''' <summary>
        ''' Index is ignored, so any value (even 0 or an out-of-range number) gives the same single
        ''' SyncObject. Outlook's collection is indexed from 1 and fails on an index it does not
        ''' hold.
        ''' </summary>
        Public Function Item(Index As Object) As SyncObject
            Return m_Sync
        End Function
    End Class

    Public Class SyncObject
        Public Event SyncStart()
        Public Event SyncEnd()

        Friend Sub OnSyncStart()
            RaiseEvent SyncStart()
        End Sub

        Friend Sub OnSyncEnd()
            RaiseEvent SyncEnd()
        End Sub
    End Class

    Public Class _Explorer
        Friend App As _Application
        Friend m_Folder As MAPIFolder
        Friend m_Selection As New Selection()

        Public Event FolderSwitch()
        Public Event SelectionChange()

        Friend Sub New(app As _Application)
            Me.App = app
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return App.Application
            End Get
        End Property

        Public Property CurrentFolder As MAPIFolder
            Get
                If m_Folder Is Nothing Then m_Folder = App.Store.DefaultFolder(OlDefaultFolders.olFolderInbox)
                Return m_Folder
            End Get
            Set(value As MAPIFolder)
                SetCurrentFolder(value)
            End Set
        End Property

        Public ReadOnly Property Selection As Selection
            Get
                Return m_Selection
            End Get
        End Property

        Public ReadOnly Property Caption As String
            Get
                Return CurrentFolder.Name & " - " & App.Store.UserAddress & " - Outlook"
            End Get
        End Property

        ''' <summary>Host-facing: shows another folder and raises FolderSwitch (the selection empties).</summary>
        Public Sub SetCurrentFolder(folder As MAPIFolder)
            m_Folder = folder
            m_Selection = New Selection()
            RaiseEvent FolderSwitch()
            RaiseEvent SelectionChange()
        End Sub

        ''' <summary>Host-facing: selects these items and raises SelectionChange.</summary>
        Public Sub SetSelection(items As IEnumerable)
            Dim s As New Selection()
            If items IsNot Nothing Then
                For Each o In items
                    s.List.Add(o)
                Next
            End If
            m_Selection = s
            RaiseEvent SelectionChange()
        End Sub
    End Class

    Public Class Explorer
        Inherits _Explorer

        Friend Sub New(app As _Application)
            MyBase.New(app)
        End Sub
    End Class

    Public Class Selection
        Implements IEnumerable
        Friend ReadOnly List As New List(Of Object)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                Return List(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class _Inspector
        Friend App As _Application
        Friend m_Item As StoreItem
        Private m_WordEditor As Word.Document
        Private m_HTMLEditor As mshtml.HTMLDocument

        Public Event InspectorActivate()
        Public Event InspectorClose()

        Friend Sub New(item As StoreItem)
            m_Item = item
            App = item.Store.App
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return App.Application
            End Get
        End Property

        Public ReadOnly Property CurrentItem As Object
            Get
                Return m_Item
            End Get
        End Property

        Public ReadOnly Property Caption As String
            Get
                Dim s = m_Item.Subject
                Return If(String.IsNullOrEmpty(s), "Untitled", s) & " - " & m_Item.KindCaption
            End Get
        End Property

        Public Property WindowState As OlWindowState = OlWindowState.olNormalWindow

        ''' <summary>HTML mail is edited in the HTML editor, plain-text mail in the text editor, anything else in the RTF editor.</summary>
        Public ReadOnly Property EditorType As OlEditorType
            Get
                Dim m = TryCast(m_Item, _MailItem)
                If m IsNot Nothing AndAlso m.BodyFormat = OlBodyFormat.olFormatHTML Then Return OlEditorType.olEditorHTML
                If m IsNot Nothing AndAlso m.BodyFormat = OlBodyFormat.olFormatPlain Then Return OlEditorType.olEditorText
                Return OlEditorType.olEditorRTF
            End Get
        End Property

        ''' <summary>
        ''' This is False for HTML mail here, whereas Outlook, whose item editor is Word, returns
        ''' True for every inspector.
        ''' </summary>
        Public ReadOnly Property IsWordMail As Boolean
            Get
                Return EditorType <> OlEditorType.olEditorHTML
            End Get
        End Property

        Public ReadOnly Property WordEditor As Object
            Get
                If m_WordEditor Is Nothing Then m_WordEditor = New Word.Document(Me)
                Return m_WordEditor
            End Get
        End Property

        Public ReadOnly Property HTMLEditor As Object
            Get
                If m_HTMLEditor Is Nothing Then m_HTMLEditor = New mshtml.HTMLDocument(Me)
                Return m_HTMLEditor
            End Get
        End Property

        ' The editors' caret and selection, as positions in the body being edited (the HTML body of an
        ' HTML mail, else the text body); -1 is the start of the body.
        Friend SelStart As Integer = -1
        Friend SelEnd As Integer = -1

        Private Function EditedBody(ByRef html As Boolean) As String
            Dim m = TryCast(m_Item, _MailItem)
            html = m IsNot Nothing AndAlso m.BodyFormat = OlBodyFormat.olFormatHTML
            Dim body = If(html, m.HTMLBody, m_Item.Body)
            If SelStart < 0 Then
                Dim bodyTag = System.Text.RegularExpressions.Regex.Match(body, "<body[^>]*>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                SelStart = If(html AndAlso bodyTag.Success, bodyTag.Index + bodyTag.Length, 0)
                SelEnd = SelStart
            End If
            SelStart = Math.Min(SelStart, body.Length)
            SelEnd = Math.Min(Math.Max(SelEnd, SelStart), body.Length)
            Return body
        End Function

        Friend Function SelectedText() As String
            Dim html As Boolean
            Dim body = EditedBody(html)
            Return body.Substring(SelStart, SelEnd - SelStart)
        End Function

        ''' <summary>Inserts text (or HTML) after the selection and extends the selection over it.</summary>
        Friend Sub InsertAtSelection(text As String, isHtml As Boolean)
            Dim html As Boolean
            Dim body = EditedBody(html)
            Dim piece = If(text, "")
            If html AndAlso Not isHtml Then piece = Net.WebUtility.HtmlEncode(piece).Replace(vbCrLf, "<br>").Replace(vbLf, "<br>")
            If isHtml AndAlso Not html Then piece = _MailItem.HtmlToText(piece)
            body = body.Insert(SelEnd, piece)
            SelEnd += piece.Length
            If html Then CType(m_Item, _MailItem).HTMLBody = body Else m_Item.Body = body
        End Sub

        Public Sub Display(Optional Modal As Object = Nothing)
            App.ShowInspector(CType(Me, Inspector))
        End Sub

        ''' <summary>Raises Activate (the host shows the window).</summary>
        Public Sub Activate()
            App.Store.App.m_ActiveInspector = CType(Me, Inspector)
            RaiseEvent InspectorActivate()
        End Sub

        Public Sub Close(SaveMode As OlInspectorClose)
            If SaveMode = OlInspectorClose.olSave Then m_Item.Save()
            Dim host = App.Store.App
            host.m_Inspectors.Remove(CType(Me, Inspector))
            If host.m_ActiveInspector Is Me Then host.m_ActiveInspector = host.m_Inspectors.LastOrDefault()
            m_Item.ItemInspector = Nothing
            RaiseEvent InspectorClose()
        End Sub
    End Class

    Public Class Inspector
        Inherits _Inspector

        Friend Sub New(item As StoreItem)
            MyBase.New(item)
        End Sub
    End Class

End Namespace
