' Stands in for the framework's Outlook application events component (AddinExpress.MSO.ADXOutlookAppEvents)
' and its ItemSend argument class: it forwards the Outlook Application's events (Startup, Quit,
' NewMailEx, ItemSend), the active explorer's FolderSwitch, each inspector's Activate and the
' SyncObject's SyncStart/SyncEnd to the add-in. ADXAddinModule.ConnectToHost hooks it up.
' ExplorerInlineResponse is declared for the add-in's handler; this host has no inline replies.
Imports Olk = Microsoft.Office.Interop.Outlook

Namespace AddinExpress.MSO

    Public Class ADXOlItemSendEventArgs
        Inherits EventArgs
        Public ReadOnly Property Item As Object
        Public Property Cancel As Boolean
        Public Sub New(item As Object)
            Me.Item = item
        End Sub
    End Class

    Public Class ADXOutlookAppEvents
        Inherits Component

        Private m_Module As ADXAddinModule
        Private m_App As Olk._Application
        Private m_Explorer As Olk._Explorer
        Private m_Sync As Olk.SyncObject
        Private ReadOnly m_Inspectors As New List(Of InspectorSink)

        Public Event Startup As EventHandler
        Public Event Quit As EventHandler
        Public Event NewMailEx(sender As Object, entryIDCollection As String)
        Public Event ItemSend(sender As Object, e As ADXOlItemSendEventArgs)
        Public Event ExplorerFolderSwitch(sender As Object, explorer As Object)
        Public Event ExplorerInlineResponse(sender As Object, itemObject As Object)
        Public Event InspectorActivate(sender As Object, inspector As Object, folderName As String)
        Public Event SyncStart(sender As Object, syncObject As Object)
        Public Event SyncEnd(sender As Object, syncObject As Object)

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Friend Sub Attach(owner As ADXAddinModule, app As Olk._Application)
            Detach()
            If app Is Nothing Then Return
            m_Module = owner
            m_App = app
            AddHandler m_App.Startup, AddressOf App_Startup
            AddHandler m_App.Quit, AddressOf App_Quit
            AddHandler m_App.NewMailEx, AddressOf App_NewMailEx
            AddHandler m_App.ItemSend, AddressOf App_ItemSend
            AddHandler m_App.NewInspector, AddressOf App_NewInspector
            m_Explorer = m_App.ActiveExplorer()
            If m_Explorer IsNot Nothing Then AddHandler m_Explorer.FolderSwitch, AddressOf Explorer_FolderSwitch
            If m_App.Session.SyncObjects.Count > 0 Then
                m_Sync = m_App.Session.SyncObjects.Item(1)
                AddHandler m_Sync.SyncStart, AddressOf Sync_SyncStart
                AddHandler m_Sync.SyncEnd, AddressOf Sync_SyncEnd
            End If
        End Sub

        Friend Sub Detach()
            If m_App Is Nothing Then Return
            RemoveHandler m_App.Startup, AddressOf App_Startup
            RemoveHandler m_App.Quit, AddressOf App_Quit
            RemoveHandler m_App.NewMailEx, AddressOf App_NewMailEx
            RemoveHandler m_App.ItemSend, AddressOf App_ItemSend
            RemoveHandler m_App.NewInspector, AddressOf App_NewInspector
            If m_Explorer IsNot Nothing Then RemoveHandler m_Explorer.FolderSwitch, AddressOf Explorer_FolderSwitch
            If m_Sync IsNot Nothing Then
                RemoveHandler m_Sync.SyncStart, AddressOf Sync_SyncStart
                RemoveHandler m_Sync.SyncEnd, AddressOf Sync_SyncEnd
            End If
            For Each sink In m_Inspectors.ToList()
                sink.Detach()
            Next
            m_App = Nothing
            m_Explorer = Nothing
            m_Sync = Nothing
        End Sub

        Private Sub App_Startup()
            m_Module.CallSafely(Sub() RaiseEvent Startup(Me, EventArgs.Empty))
        End Sub

        Private Sub App_Quit()
            m_Module.CallSafely(Sub() RaiseEvent Quit(Me, EventArgs.Empty))
        End Sub

        Private Sub App_NewMailEx(entryIDCollection As String)
            m_Module.CallSafely(Sub() RaiseEvent NewMailEx(Me, entryIDCollection))
        End Sub

        Private Sub App_ItemSend(item As Object, ByRef cancel As Boolean)
            Dim e As New ADXOlItemSendEventArgs(item) With {.Cancel = cancel}
            m_Module.CallSafely(Sub() RaiseEvent ItemSend(Me, e))
            cancel = e.Cancel
        End Sub

        Private Sub Explorer_FolderSwitch()
            m_Module.CallSafely(Sub() RaiseEvent ExplorerFolderSwitch(Me, m_Explorer))
        End Sub

        Private Sub Sync_SyncStart()
            m_Module.CallSafely(Sub() RaiseEvent SyncStart(Me, m_Sync))
        End Sub

        Private Sub Sync_SyncEnd()
            m_Module.CallSafely(Sub() RaiseEvent SyncEnd(Me, m_Sync))
        End Sub

        Private Sub App_NewInspector(inspector As Olk.Inspector)
            If m_Inspectors.Any(Function(x) x.Inspector Is inspector) Then Return
            m_Inspectors.Add(New InspectorSink(Me, inspector))
        End Sub

        Private Sub Inspector_Activate(inspector As Olk._Inspector)
            Dim folderName = ""
            Try
                folderName = inspector.CurrentItem.Parent.Name
            Catch
            End Try
            m_Module.CallSafely(Sub() RaiseEvent InspectorActivate(Me, inspector, folderName))
        End Sub

        ' Listens to one inspector until it closes.
        Private Class InspectorSink
            Private ReadOnly m_Owner As ADXOutlookAppEvents
            Public ReadOnly Inspector As Olk._Inspector

            Public Sub New(owner As ADXOutlookAppEvents, insp As Olk._Inspector)
                m_Owner = owner
                Inspector = insp
                AddHandler Inspector.InspectorActivate, AddressOf OnActivate
                AddHandler Inspector.InspectorClose, AddressOf Detach
            End Sub

            Private Sub OnActivate()
                m_Owner.Inspector_Activate(Inspector)
            End Sub

            Public Sub Detach()
                RemoveHandler Inspector.InspectorActivate, AddressOf OnActivate
                RemoveHandler Inspector.InspectorClose, AddressOf Detach
                m_Owner.m_Inspectors.Remove(Me)
            End Sub
        End Class

    End Class

End Namespace
