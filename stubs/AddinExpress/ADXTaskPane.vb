' Stands in for the framework's task pane and built-in control components (AddinExpress.MSO.ADXTaskPane,
' AddinExpress.MSO.ADXBuiltInControl) and their enums. A task pane shows the add-in's UserControl named
' by ControlProgID (ProgId or full class name) in the host's explorer while Visible.
'
' Host-facing: GetControl(assembly) makes (once) and returns the pane's control; VisibleChanged tells
' the host to show or hide it.

Namespace AddinExpress.MSO

    Public Enum ADXCTPDockPositionRestrict
        ctpDockPositionRestrictNone = 0
        ctpDockPositionRestrictNoChange = 1
    End Enum

    Public Enum ADXCTPOutlookWindow
        olcwExplorer = 1
    End Enum

    Public Class ADXTaskPane
        Inherits Component

        Private m_Visible As Boolean = True
        Private m_Control As Control

        Public Event VisibleChanged As EventHandler

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Property ControlProgID As String = ""
        Public Property DockPositionRestrict As ADXCTPDockPositionRestrict
        Public Property OutlookWindows As ADXCTPOutlookWindow = ADXCTPOutlookWindow.olcwExplorer
        Public Property SupportedApps As ADXOfficeHostApp = ADXOfficeHostApp.ohaOutlook
        Public Property Title As String = ""

        Public Property Visible As Boolean
            Get
                Return m_Visible
            End Get
            Set(value As Boolean)
                If value = m_Visible Then Return
                m_Visible = value
                RaiseEvent VisibleChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Function GetControl(asm As Reflection.Assembly) As Control
            If m_Control Is Nothing OrElse m_Control.IsDisposed Then
                Dim t = ADXAddinModule.FindProgIdType(asm, ControlProgID)
                If t Is Nothing Then Throw New TypeLoadException("No control class " & ControlProgID & " in " & asm.GetName().Name)
                m_Control = DirectCast(Activator.CreateInstance(t), Control)
            End If
            Return m_Control
        End Function

        Friend Sub RemoveControl()
            If m_Control IsNot Nothing Then m_Control.Dispose()
            m_Control = Nothing
        End Sub

    End Class

    ''' <summary>A built-in Office command bar control the add-in refers to; this host has no command bars.</summary>
    Public Class ADXBuiltInControl
        Inherits Component

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Property CommandBar As Object
        Public Property ControlTag As String = ""
    End Class

End Namespace
