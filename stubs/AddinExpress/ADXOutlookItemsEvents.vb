' Stands in for the framework's Outlook event sinks that the add-in derives from:
' AddinExpress.MSO.ADXOutlookItemsEvents (the items of a folder: ItemAdd, ItemChange, ItemRemove) and
' AddinExpress.MSO.ADXOutlookItemEvents (the events of one item). ConnectTo hooks the Outlook stand-in's
' events and calls the overridden Process* methods; what they throw goes to the module's OnError.
Imports Olk = Microsoft.Office.Interop.Outlook

Namespace AddinExpress.MSO

    Public MustInherit Class ADXOutlookItemsEvents
        Implements IDisposable

        Private ReadOnly m_Module As ADXAddinModule
        Private ReadOnly m_Items As New List(Of Olk.Items)

        Public Sub New(ADXModule As ADXAddinModule)
            m_Module = ADXModule
        End Sub

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return m_Items.Count > 0
            End Get
        End Property

        ''' <summary>Listens to the items of folder (and of its subfolders when includeSubfolders).</summary>
        Public Sub ConnectTo(folder As Object, connectItems As Boolean, Optional includeSubfolders As Boolean = False)
            If folder Is Nothing Then Throw New ArgumentNullException(NameOf(folder))
            RemoveConnection()
            If connectItems Then Connect(DirectCast(folder, Olk.MAPIFolder), includeSubfolders)
        End Sub

        Private Sub Connect(folder As Olk.MAPIFolder, includeSubfolders As Boolean)
            Dim items As Olk.Items = folder.Items
            AddHandler items.ItemAdd, AddressOf OnItemAdd
            AddHandler items.ItemChange, AddressOf OnItemChange
            AddHandler items.ItemRemove, AddressOf OnItemRemove
            m_Items.Add(items)
            If includeSubfolders Then
                For Each child As Olk.MAPIFolder In folder.Folders
                    Connect(child, True)
                Next
            End If
        End Sub

        Public Sub RemoveConnection()
            For Each items In m_Items
                RemoveHandler items.ItemAdd, AddressOf OnItemAdd
                RemoveHandler items.ItemChange, AddressOf OnItemChange
                RemoveHandler items.ItemRemove, AddressOf OnItemRemove
            Next
            m_Items.Clear()
        End Sub

        Private Sub OnItemAdd(item As Object)
            m_Module.CallSafely(Sub() ProcessItemAdd(item))
        End Sub

        Private Sub OnItemChange(item As Object)
            m_Module.CallSafely(Sub() ProcessItemChange(item))
        End Sub

        Private Sub OnItemRemove()
            m_Module.CallSafely(AddressOf ProcessItemRemove)
        End Sub

        Public MustOverride Sub ProcessItemAdd(Item As Object)
        Public MustOverride Sub ProcessItemChange(Item As Object)
        Public MustOverride Sub ProcessItemRemove()

        Public Sub Dispose() Implements IDisposable.Dispose
            RemoveConnection()
        End Sub

    End Class

    Public MustInherit Class ADXOutlookItemEvents
        Implements IDisposable

        Private ReadOnly m_Module As ADXAddinModule
        Private m_Inspector As Olk._Inspector

        Public Sub New(ADXModule As ADXAddinModule)
            m_Module = ADXModule
        End Sub

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return m_Inspector IsNot Nothing
            End Get
        End Property

        ''' <summary>Listens to an item (or to the item of an inspector): it opens and closes with
        ''' the inspector that shows it.</summary>
        Public Sub ConnectTo(item As Object, connectEvents As Boolean)
            If item Is Nothing Then Throw New ArgumentNullException(NameOf(item))
            RemoveConnection()
            If Not connectEvents Then Return
            ' Only the inspector's InspectorActivate and InspectorClose are hooked, so
            ' ProcessOpen, ProcessClose and ProcessUnload are the only Process methods this stub
            ' ever calls; the Add-in Express item sink listens to the item's own events, which
            ' also drive ProcessSend, ProcessWrite and the other Process methods.
            m_Inspector = If(TryCast(item, Olk._Inspector), CType(item.GetInspector, Olk._Inspector))
            AddHandler m_Inspector.InspectorActivate, AddressOf OnOpen
            AddHandler m_Inspector.InspectorClose, AddressOf OnClose
        End Sub

        Public Sub RemoveConnection()
            If m_Inspector Is Nothing Then Return
            RemoveHandler m_Inspector.InspectorActivate, AddressOf OnOpen
            RemoveHandler m_Inspector.InspectorClose, AddressOf OnClose
            m_Inspector = Nothing
        End Sub

        Private Sub OnOpen()
            ' ProcessOpen runs on every activation of the inspector window rather than once when
            ' the item opens, and E.Cancel is never read afterwards, whereas in Add-in Express
            ' setting it stops the item from opening.
            m_Module.CallSafely(Sub() ProcessOpen(New ADXCancelEventArgs))
        End Sub

        Private Sub OnClose()
            ' E.Cancel is ignored here, so the inspector closes and ProcessUnload follows
            ' regardless; in Add-in Express setting it keeps the item open.
            m_Module.CallSafely(Sub() ProcessClose(New ADXCancelEventArgs))
            m_Module.CallSafely(AddressOf ProcessUnload)
        End Sub

        Public MustOverride Sub ProcessAttachmentAdd(Attachment As Object)
        Public MustOverride Sub ProcessAttachmentRead(Attachment As Object)
        Public MustOverride Sub ProcessAttachmentRemove(Attachment As Object)
        Public MustOverride Sub ProcessBeforeAttachmentAdd(Attachment As Object, E As ADXCancelEventArgs)
        Public MustOverride Sub ProcessBeforeAttachmentPreview(Attachment As Object, E As ADXCancelEventArgs)
        Public MustOverride Sub ProcessBeforeAttachmentRead(Attachment As Object, E As ADXCancelEventArgs)
        Public MustOverride Sub ProcessBeforeAttachmentSave(Attachment As Object, E As ADXCancelEventArgs)
        Public MustOverride Sub ProcessBeforeAttachmentWriteToTempFile(Attachment As Object, E As ADXCancelEventArgs)
        Public MustOverride Sub ProcessBeforeAutoSave(E As ADXCancelEventArgs)
        Public MustOverride Sub ProcessBeforeCheckNames(E As ADXCancelEventArgs)
        Public MustOverride Sub ProcessBeforeDelete(Item As Object, E As ADXCancelEventArgs)
        Public MustOverride Sub ProcessClose(E As ADXCancelEventArgs)
        Public MustOverride Sub ProcessCustomAction(Action As Object, Response As Object, E As ADXCancelEventArgs)
        Public MustOverride Sub ProcessCustomPropertyChange(Name As String)
        Public MustOverride Sub ProcessForward(Forward As Object, E As ADXCancelEventArgs)
        Public MustOverride Sub ProcessOpen(E As ADXCancelEventArgs)
        Public MustOverride Sub ProcessPropertyChange(Name As String)
        Public MustOverride Sub ProcessRead()
        Public MustOverride Sub ProcessReply(Response As Object, E As ADXCancelEventArgs)
        Public MustOverride Sub ProcessReplyAll(Response As Object, E As ADXCancelEventArgs)
        Public MustOverride Sub ProcessSend(E As ADXCancelEventArgs)
        Public MustOverride Sub ProcessUnload()
        Public MustOverride Sub ProcessWrite(E As ADXCancelEventArgs)

        Public Sub Dispose() Implements IDisposable.Dispose
            RemoveConnection()
        End Sub

    End Class

End Namespace
