' Stand-in for the grid suite's editors (namespace Infragistics.Win.UltraWinEditors): a font-name
' box built on a WinForms ComboBox, and a colour picker that opens the WinForms ColorDialog.

Namespace Infragistics.Win.UltraWinEditors

    ''' <summary>A drop-down of the installed font families.</summary>
    Public Class UltraFontNameEditor
        Inherits ComboBox
        Implements ISupportInitialize

        Private m_LastGood As String = ""

        Public Sub New()
            For Each family As FontFamily In FontFamily.Families
                Items.Add(family.Name)
            Next
        End Sub

        Public Shadows Property DropDownStyle As DropDownStyle
            Get
                Return If(MyBase.DropDownStyle = ComboBoxStyle.DropDown, DropDownStyle.DropDown, DropDownStyle.Default)
            End Get
            Set(value As DropDownStyle)
                MyBase.DropDownStyle = If(value = DropDownStyle.DropDown, ComboBoxStyle.DropDown, ComboBoxStyle.DropDownList)
            End Set
        End Property

        Public Property HideSelection As Boolean

        ''' <summary>When True a typed name that is no installed font goes back to the last good one.</summary>
        Public Property LimitToList As Boolean

        Public Property SortStyle As ValueListSortStyle
            Get
                Return If(Sorted, ValueListSortStyle.Ascending, ValueListSortStyle.None)
            End Get
            Set(value As ValueListSortStyle)
                Sorted = value = ValueListSortStyle.Ascending
            End Set
        End Property

        Protected Overrides Sub OnValidating(e As CancelEventArgs)
            If Not LimitToList OrElse Text = "" OrElse FindStringExact(Text) >= 0 Then
                m_LastGood = Text
            Else
                Text = m_LastGood
            End If
            MyBase.OnValidating(e)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>Shows a colour by name; its button opens the colour dialog.</summary>
    Public Class UltraColorPicker
        Inherits UserControl
        Implements ISupportInitialize

        Private ReadOnly m_Swatch As New Panel
        Private ReadOnly m_Name As New Label
        Private WithEvents m_Pick As New Button
        Private m_Color As Color = Color.Black

        Public Sub New()
            m_Swatch.Dock = DockStyle.Left
            m_Swatch.Width = 20
            m_Swatch.BorderStyle = BorderStyle.FixedSingle
            m_Pick.Dock = DockStyle.Right
            m_Pick.Width = 24
            m_Pick.Text = "..."
            m_Name.Dock = DockStyle.Fill
            m_Name.TextAlign = ContentAlignment.MiddleLeft
            Controls.Add(m_Name)
            Controls.Add(m_Swatch)
            Controls.Add(m_Pick)
            ShowColor()
        End Sub

        ''' <summary>The colour's name; setting it to a colour name picks that colour.</summary>
        <Browsable(True)>
        Public Overrides Property Text As String
            Get
                Return m_Name.Text
            End Get
            Set(value As String)
                Dim named As Color = Color.FromName(If(value, ""))
                If named.IsKnownColor Then m_Color = named
                ShowColor()
            End Set
        End Property

        ''' <summary>The colour as HTML writes it, for example "#FF0000" or "Red".</summary>
        Public ReadOnly Property ColorHtml As String
            Get
                Return ColorTranslator.ToHtml(m_Color)
            End Get
        End Property

        Private Sub ShowColor()
            m_Swatch.BackColor = m_Color
            m_Name.Text = If(m_Color.IsNamedColor, m_Color.Name, ColorTranslator.ToHtml(m_Color))
        End Sub

        Private Sub m_Pick_Click(sender As Object, e As EventArgs) Handles m_Pick.Click
            Using dialog As New ColorDialog
                dialog.Color = m_Color
                If dialog.ShowDialog(Me) = DialogResult.OK Then
                    m_Color = dialog.Color
                    ShowColor()
                End If
            End Using
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
