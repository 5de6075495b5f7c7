' Stands in for the framework's Outlook forms: AddinExpress.OL.ADXOlForm (a Form the host embeds in its
' explorer and inspector windows), ADXOlFormsManager with its ADXOlFormsCollectionItem entries (which
' form class goes to which window, folder or item type, and where), their enums and event arguments.
'
' Host-facing members of ADXOlFormsManager (the host calls them on the UI thread):
'   ShowForms(window, isInspector, itemType, moduleArea, formArea)   shows in window the forms whose
'       item types fit itemType (an Outlook OlItemType), making instances as needed (ADXBeforeFormInstanceCreate,
'       ADXBeforeFormShow, ADXAfterFormShow); hides the others (and drops them unless Cached).
'   SelectionChanged(window) / FolderSwitched(window)   ADXSelectionChange / ADXFolderSwitch on its forms.
'   CloseForms(window)   drops the window's forms.   RaisePaneShow(explorer)  the navigation/reading pane events.
Imports Olk = Microsoft.Office.Interop.Outlook

Namespace AddinExpress.OL

    Public Enum ADXOlVisualStyle
        olcxVS2010 = 1
    End Enum

    <Flags>
    Public Enum ADXOlExplorerItemTypes
        olMail = 1
        olAppointment = 2
    End Enum

    <Flags>
    Public Enum ADXOlInspectorItemTypes
        olMail = 1
        olAppointment = 2
    End Enum

    ''' <summary>Low byte: the region; higher bits: how the form sits there. The host puts ModuleArea
    ''' forms under the folder list and every other layout beside the item list.</summary>
    <Flags>
    Public Enum ADXOlExplorerLayout
        ModuleArea = 1
        FormArea = 3
        Center = &H100
        NoWrappedFormIcon = &H1000
        NoWrappedFormDescription = &H2000
    End Enum

    Public Enum ADXOlInspectorLayout
        FormArea = 0
    End Enum

    Public Enum ADXOlCachingStrategy
        None = 0
        CacheInstances = 1
    End Enum

    Public Enum ADXOlSplitterBehavior
        Std = 0
    End Enum

    Public Enum EmbeddedFormStates
        Visible = 1
    End Enum

    Public Class BeforeFormInstanceCreateEventArgs
        Inherits EventArgs
        Public ReadOnly Property Item As ADXOlFormsCollectionItem
        Public Property Cancel As Boolean
        Public Sub New(item As ADXOlFormsCollectionItem)
            Me.Item = item
        End Sub
    End Class

    Public Class NavigationPaneShowEventArgs
        Inherits EventArgs
        Public ReadOnly Property ExplorerObj As Object
        Public Sub New(explorer As Object)
            ExplorerObj = explorer
        End Sub
    End Class

    Public Class ReadingPaneShowEventArgs
        Inherits EventArgs
        Public ReadOnly Property ExplorerObj As Object
        Public Sub New(explorer As Object)
            ExplorerObj = explorer
        End Sub
    End Class

    Public Class ADXOlForm
        Inherits Form

        Private m_HiddenByForm As Boolean

        Public Event ADXBeforeFormShow()
        Public Event ADXAfterFormShow()
        Public Event ADXSelectionChange()
        Public Event ADXFolderSwitch(sender As Object, args As ADXFolderSwitchEventArgs)

        Public Class ADXFolderSwitchEventArgs
            Inherits EventArgs
            Public ReadOnly Property FolderObj As Object
            Public Sub New(folder As Object)
                FolderObj = folder
            End Sub
        End Class

        ''' <summary>The explorer or inspector window the form is shown in.</summary>
        Public ReadOnly Property ExplorerObj As Object
            Get
                Return If(IsInspectorForm, Nothing, Window)
            End Get
        End Property

        Public ReadOnly Property InspectorObj As Object
            Get
                Return If(IsInspectorForm, Window, Nothing)
            End Get
        End Property

        Friend Property Window As Object
        Friend Property IsInspectorForm As Boolean
        Friend Property Item As ADXOlFormsCollectionItem

        ''' <summary>A form that hides itself (in ADXBeforeFormShow, say) stays hidden until shown again.</summary>
        Public Shadows Sub Hide()
            m_HiddenByForm = True
            MyBase.Hide()
        End Sub

        Friend Sub ShowIn(area As Control)
            If Parent IsNot area Then
                TopLevel = False
                FormBorderStyle = FormBorderStyle.None
                Dock = DockStyle.Fill
                area.Controls.Add(Me)
            End If
            m_HiddenByForm = False
            RaiseEvent ADXBeforeFormShow()
            If m_HiddenByForm Then Return
            MyBase.Show()
            BringToFront()
            RaiseEvent ADXAfterFormShow()
            ' An embedded form is not a top-level window, so WinForms never activates it: the
            ' host activates it as it shows it, as Outlook does for the form in the active window.
            OnActivated(EventArgs.Empty)
        End Sub

        Friend Sub RaiseSelectionChange()
            RaiseEvent ADXSelectionChange()
        End Sub

        Friend Sub RaiseFolderSwitch(folder As Object)
            RaiseEvent ADXFolderSwitch(Me, New ADXFolderSwitchEventArgs(folder))
        End Sub

    End Class

    Public Class ADXOlFormsCollectionItem
        Inherits Component

        Friend ReadOnly Instances As New List(Of ADXOlForm)

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Property AlwaysShowHeader As Boolean
        Public Property FormClassName As String = ""
        Public Property ExplorerItemTypes As ADXOlExplorerItemTypes
        Public Property ExplorerLayout As ADXOlExplorerLayout = ADXOlExplorerLayout.FormArea
        Public Property InspectorItemTypes As ADXOlInspectorItemTypes
        Public Property InspectorLayout As ADXOlInspectorLayout
        Public Property IsHiddenStateAllowed As Boolean = True
        Public Property RestoreFromMinimizedState As Boolean
        Public Property Cached As ADXOlCachingStrategy
        Public Property CloseButton As Boolean
        Public Property Splitter As ADXOlSplitterBehavior

        Public ReadOnly Property FormInstanceCount As Integer
            Get
                Return Instances.Count
            End Get
        End Property

        Public Function FormInstances(index As Integer) As ADXOlForm
            Return Instances(index)
        End Function

        ''' <summary>The instance in the active window (the active inspector, else the explorer)
        ''' that is in the given state, or Nothing.</summary>
        Public Function GetCurrentForm(state As EmbeddedFormStates) As ADXOlForm
            Dim app = TryCast(AddinExpress.MSO.ADXAddinModule.CurrentInstance?.HostApplication, Olk._Application)
            If app Is Nothing Then Return Nothing
            Dim windows As Object() = {app.ActiveInspector(), app.ActiveExplorer()}
            For Each w In windows
                Dim f = Instances.FirstOrDefault(Function(x) x.Window Is w AndAlso w IsNot Nothing)
                If f IsNot Nothing AndAlso (state <> EmbeddedFormStates.Visible OrElse f.Visible) Then Return f
            Next
            Return Nothing
        End Function

        Friend Function Fits(isInspector As Boolean, itemType As Olk.OlItemType) As Boolean
            ' Only mail and appointment items map to a flag here, so every other Outlook item type
            ' gives 0 and fits no form; the framework's item-type flags also cover further item
            ' kinds.
            Dim flag = If(itemType = Olk.OlItemType.olMailItem, 1, If(itemType = Olk.OlItemType.olAppointmentItem, 2, 0))
            Return flag <> 0 AndAlso (If(isInspector, CInt(InspectorItemTypes), CInt(ExplorerItemTypes)) And flag) <> 0
        End Function

    End Class

    Public Class ADXOlFormsManager
        Inherits Component

        Private m_Owner As AddinExpress.MSO.ADXAddinModule
        Private ReadOnly m_Items As New List(Of ADXOlFormsCollectionItem)
        Private ReadOnly m_Missing As New HashSet(Of String)

        Public Event ADXBeforeFormInstanceCreate(sender As Object, args As BeforeFormInstanceCreateEventArgs)
        Public Event ADXNavigationPaneShow(sender As Object, args As NavigationPaneShowEventArgs)
        Public Event ADXReadingPaneShow(sender As Object, args As ReadingPaneShowEventArgs)
        Public Event OnInitialize()

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public ReadOnly Property Items As List(Of ADXOlFormsCollectionItem)
            Get
                Return m_Items
            End Get
        End Property

        Public Property VisualStyle As ADXOlVisualStyle

        Public Sub SetOwner(owner As AddinExpress.MSO.ADXAddinModule)
            m_Owner = owner
        End Sub

        Friend Sub Initialize(owner As AddinExpress.MSO.ADXAddinModule)
            If m_Owner Is Nothing Then m_Owner = owner
            m_Owner.CallSafely(Sub() RaiseEvent OnInitialize())
        End Sub

        Public Sub RaisePaneShow(explorer As Object)
            m_Owner.CallSafely(Sub() RaiseEvent ADXNavigationPaneShow(Me, New NavigationPaneShowEventArgs(explorer)))
            m_Owner.CallSafely(Sub() RaiseEvent ADXReadingPaneShow(Me, New ReadingPaneShowEventArgs(explorer)))
        End Sub

        Public Sub ShowForms(window As Object, isInspector As Boolean, itemType As Olk.OlItemType, moduleArea As Control, formArea As Control)
            For Each item In m_Items
                Dim form = item.Instances.FirstOrDefault(Function(x) x.Window Is window)
                If Not item.Fits(isInspector, itemType) Then
                    If form IsNot Nothing Then
                        form.Visible = False
                        If item.Cached <> ADXOlCachingStrategy.CacheInstances Then Drop(item, form)
                    End If
                    Continue For
                End If
                If form Is Nothing Then form = CreateForm(item, window, isInspector)
                If form Is Nothing Then Continue For
                Dim area = If(isInspector OrElse (CInt(item.ExplorerLayout) And &HFF) <> ADXOlExplorerLayout.ModuleArea, formArea, moduleArea)
                Dim f = form
                m_Owner.CallSafely(Sub() f.ShowIn(area))
            Next
        End Sub

        Private Function CreateForm(item As ADXOlFormsCollectionItem, window As Object, isInspector As Boolean) As ADXOlForm
            Dim args As New BeforeFormInstanceCreateEventArgs(item)
            m_Owner.CallSafely(Sub() RaiseEvent ADXBeforeFormInstanceCreate(Me, args))
            If args.Cancel Then Return Nothing
            Dim t = AddinExpress.MSO.ADXAddinModule.FindProgIdType(m_Owner.GetType().Assembly, item.FormClassName)
            If t Is Nothing Then
                If m_Missing.Add(item.FormClassName) Then Trace.WriteLine("ADXOlFormsManager: no form class " & item.FormClassName & " in the add-in; not shown.")
                Return Nothing
            End If
            Dim form As ADXOlForm = Nothing
            m_Owner.CallSafely(Sub() form = DirectCast(Activator.CreateInstance(t), ADXOlForm))
            If form Is Nothing Then Return Nothing
            form.Window = window
            form.IsInspectorForm = isInspector
            form.Item = item
            item.Instances.Add(form)
            Return form
        End Function

        Private Sub Drop(item As ADXOlFormsCollectionItem, form As ADXOlForm)
            item.Instances.Remove(form)
            m_Owner.CallSafely(AddressOf form.Dispose)
        End Sub

        Public Sub SelectionChanged(window As Object)
            For Each f In FormsOf(window)
                m_Owner.CallSafely(AddressOf f.RaiseSelectionChange)
            Next
        End Sub

        Public Sub FolderSwitched(window As Object, folder As Object)
            For Each f In FormsOf(window)
                m_Owner.CallSafely(Sub() f.RaiseFolderSwitch(folder))
            Next
        End Sub

        Public Sub CloseForms(window As Object)
            For Each item In m_Items
                For Each form In item.Instances.Where(Function(x) x.Window Is window).ToList()
                    Drop(item, form)
                Next
            Next
        End Sub

        Private Function FormsOf(window As Object) As List(Of ADXOlForm)
            Return m_Items.SelectMany(Function(i) i.Instances).Where(Function(f) f.Window Is window AndAlso f.Visible).ToList()
        End Function

    End Class

End Namespace
