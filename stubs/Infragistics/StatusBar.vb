' Stand-in for the grid suite's status bar (namespace Infragistics.Win.UltraWinStatusBar) and the
' progress-bar style its panels take (Infragistics.Win.UltraWinProgressBar), built on a WinForms
' StatusStrip: a text panel is a label, a progress panel a progress bar, a button panel a button that
' raises ButtonClick. Look settings are kept and not drawn.

Namespace Infragistics.Win.UltraWinProgressBar

    Public Enum ProgressBarStyle
        [Default] = 0
        Continuous = 1
        Marquee = 2
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinStatusBar

    Public Enum PanelStyle
        Text = 0
        Progress = 1
        ProgressBar = 2
        Button = 3
        Image = 4
    End Enum

    Public Enum PanelSizingMode
        [Default] = 0
        Automatic = 1
        Spring = 2
    End Enum

    Public Enum ViewStyle
        [Default] = 0
        Windows7 = 1
        Office2007 = 2
        Excel2007 = 3
    End Enum

    Public Class UltraStatusBar
        Inherits StatusStrip

        Public Event ButtonClick(sender As Object, e As PanelEventArgs)

        Public Sub New()
            Panels = New StatusPanelsCollection(Me)
        End Sub

        Public ReadOnly Property Panels As StatusPanelsCollection
        Public Property ViewStyle As ViewStyle

        Friend Sub OnPanelButtonClick(panel As UltraStatusPanel)
            RaiseEvent ButtonClick(Me, New PanelEventArgs(panel))
        End Sub
    End Class

    Public Class StatusPanelsCollection
        Private ReadOnly m_Bar As UltraStatusBar
        Private ReadOnly m_Panels As New List(Of UltraStatusPanel)

        Friend Sub New(bar As UltraStatusBar)
            m_Bar = bar
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As UltraStatusPanel
            Get
                Return m_Panels(index)
            End Get
        End Property

        ''' <summary>Adds the panels, each shown as a strip item of the kind its Style asks for.</summary>
        Public Sub AddRange(panels As UltraStatusPanel())
            For Each panel As UltraStatusPanel In panels
                m_Panels.Add(panel)
                m_Bar.Items.Add(panel.MakeItem(m_Bar))
            Next
        End Sub
    End Class

    Public Class UltraStatusPanel
        Private m_Text As String = ""
        Private m_Item As ToolStripItem

        Public Sub New()
            ProgressBarInfo = New ProgressBarInfo(Me)
        End Sub

        Public Property Style As PanelStyle
        Public Property SizingMode As PanelSizingMode
        Public Property Width As Integer
        Public Property Appearance As New Appearance
        Public Property Control As Control
        Public ReadOnly Property ProgressBarInfo As ProgressBarInfo

        Public Property Text As String
            Get
                Return m_Text
            End Get
            Set(value As String)
                m_Text = value
                If m_Item IsNot Nothing AndAlso Not TypeOf m_Item Is ToolStripProgressBar Then m_Item.Text = value
            End Set
        End Property

        Friend ReadOnly Property ProgressItem As ToolStripProgressBar
            Get
                Return TryCast(m_Item, ToolStripProgressBar)
            End Get
        End Property

        ''' <summary>
        ''' The strip item is made only once, when AddRange adds the panel, so Style, SizingMode or
        ''' Width set afterwards change nothing in this stub, whereas the suite's status bar updates
        ''' a panel when these change.
        ''' </summary>
        Friend Function MakeItem(bar As UltraStatusBar) As ToolStripItem
            Select Case Style
                Case PanelStyle.Progress, PanelStyle.ProgressBar
                    Dim progress As New ToolStripProgressBar
                    progress.Minimum = 0
                    progress.Maximum = 100
                    progress.Value = ProgressBarInfo.Value
                    m_Item = progress
                Case PanelStyle.Button
                    Dim button As New ToolStripButton(m_Text)
                    AddHandler button.Click, Sub(sender, e) bar.OnPanelButtonClick(Me)
                    m_Item = button
                Case Else
                    Dim label As New ToolStripStatusLabel(m_Text)
                    label.Spring = SizingMode = PanelSizingMode.Spring
                    label.TextAlign = ContentAlignment.MiddleLeft
                    m_Item = label
            End Select
            If Width > 0 Then
                m_Item.AutoSize = False
                m_Item.Width = Width
            End If
            Return m_Item
        End Function
    End Class

    ''' <summary>The progress shown by a progress panel, 0 to 100.</summary>
    Public Class ProgressBarInfo
        Private ReadOnly m_Panel As UltraStatusPanel
        Private m_Value As Integer

        Friend Sub New(panel As UltraStatusPanel)
            m_Panel = panel
        End Sub

        Public Property Style As UltraWinProgressBar.ProgressBarStyle
        Public Property FillAppearance As New Appearance

        Public Property Value As Integer
            Get
                Return m_Value
            End Get
            Set(value As Integer)
                ' This stub fixes the range at 0 to 100 and clamps to it, whereas the suite's
                ' ProgressBarInfo takes its range from its own Minimum and Maximum.
                m_Value = Math.Max(0, Math.Min(100, value))
                If m_Panel.ProgressItem IsNot Nothing Then m_Panel.ProgressItem.Value = m_Value
            End Set
        End Property
    End Class

    Public Class PanelEventArgs
        Inherits EventArgs

        Public Sub New(panel As UltraStatusPanel)
            Me.Panel = panel
        End Sub

        Public ReadOnly Property Panel As UltraStatusPanel
    End Class

End Namespace
