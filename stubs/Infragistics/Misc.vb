' Stand-in for the grid suite's group boxes and label (namespace Infragistics.Win.Misc), built on the
' WinForms GroupBox, Panel and Label. Look settings are kept and not drawn.

Namespace Infragistics.Win.Misc

    Public Class UltraGroupBox
        Inherits GroupBox
        Implements ISupportInitialize

        Public Property HeaderAppearance As New Appearance

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A group box whose content can be folded away to its header line.</summary>
    Public Class UltraExpandableGroupBox
        Inherits GroupBox
        Implements ISupportInitialize

        Private Const HeaderHeight As Integer = 20
        Private m_Expanded As Boolean = True

        ''' <summary>The size the box takes when expanded.</summary>
        Public Property ExpandedSize As Size

        Public Property Expanded As Boolean
            Get
                Return m_Expanded
            End Get
            Set(value As Boolean)
                If value = m_Expanded Then Return
                m_Expanded = value
                For Each child As Control In Controls
                    child.Visible = value
                Next
                Height = If(value, If(ExpandedSize.Height > 0, ExpandedSize.Height, Height), HeaderHeight)
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>The content area of an UltraExpandableGroupBox.</summary>
    Public Class UltraExpandableGroupBoxPanel
        Inherits Panel
    End Class

    Public Class UltraLabel
        Inherits Label

        Public Property Appearance As New Appearance
        Public Property ImageTransparentColor As Color
    End Class

End Namespace
