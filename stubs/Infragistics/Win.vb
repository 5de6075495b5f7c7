' Stand-in for the grid suite's shared namespace Infragistics.Win: the Appearance object, the font
' settings inside it, the value lists a grid column picks from, and the enums the forms set.
' Look settings are kept as they are given and nothing draws them.

Namespace Infragistics.Win

    Public Enum DefaultableBoolean
        [Default] = 0
        [True] = 1
        [False] = 2
    End Enum

    Public Enum UIElementBorderStyle
        [Default] = 0
        Solid = 1
        Dotted = 2
    End Enum

    Public Enum GradientStyle
        [Default] = 0
        Vertical = 1
        Horizontal = 2
        BackwardDiagonal = 3
    End Enum

    Public Enum GradientAlignment
        [Default] = 0
        Element = 1
    End Enum

    Public Enum BackHatchStyle
        [Default] = 0
        None = 1
    End Enum

    Public Enum TextTrimming
        [Default] = 0
        EllipsisCharacter = 1
    End Enum

    Public Enum HeaderStyle
        [Default] = 0
        WindowsXPCommand = 1
    End Enum

    Public Enum HAlign
        [Default] = 0
        Left = 1
        Center = 2
    End Enum

    Public Enum VAlign
        [Default] = 0
        Middle = 1
    End Enum

    Public Enum ValueListSortStyle
        None = 0
        Ascending = 1
    End Enum

    Public Enum DropDownStyle
        [Default] = 0
        DropDown = 1
    End Enum

    ''' <summary>Colours, image, alignment and font of a part of a control. Kept, not drawn.</summary>
    Public Class Appearance
        Public Property BackColor As Color = Color.Empty
        Public Property BackColor2 As Color = Color.Empty
        Public Property BackGradientAlignment As GradientAlignment
        Public Property BackGradientStyle As GradientStyle
        Public Property BackHatchStyle As BackHatchStyle
        Public Property BorderColor As Color = Color.Empty
        Public Property ForeColor As Color = Color.Empty
        Public Property Image As Object
        Public Property ImageHAlign As HAlign
        Public Property ImageVAlign As VAlign
        Public Property TextHAlign As HAlign
        Public Property TextHAlignAsString As String = ""
        Public Property TextVAlignAsString As String = ""
        Public Property TextTrimming As TextTrimming
        Public ReadOnly Property FontData As New FontData
    End Class

    ''' <summary>Font settings of an Appearance. Kept, not drawn.</summary>
    Public Class FontData
        Public Property Bold As DefaultableBoolean
        Public Property Italic As DefaultableBoolean
        Public Property Strikeout As DefaultableBoolean
        Public Property Underline As DefaultableBoolean

        Public Property BoldAsString As String
            Get
                Return Bold.ToString
            End Get
            Set(value As String)
                Bold = CType([Enum].Parse(GetType(DefaultableBoolean), value, True), DefaultableBoolean)
            End Set
        End Property
    End Class

    ''' <summary>A list of values a drop-down column offers.</summary>
    Public Class ValueList
        Friend ReadOnly Property Key As String
        Public ReadOnly Property ValueListItems As New ValueListItemsCollection

        Public Sub New(key As String)
            Me.Key = key
        End Sub
    End Class

    Public Class ValueListItem
        Friend ReadOnly Property DataValue As Object

        Public Sub New(dataValue As Object)
            Me.DataValue = dataValue
        End Sub
    End Class

    Public Class ValueListItemsCollection
        Inherits System.Collections.ObjectModel.Collection(Of ValueListItem)

        Public Overloads Function Add(dataValue As Object) As ValueListItem
            Dim item As New ValueListItem(dataValue)
            MyBase.Add(item)
            Return item
        End Function
    End Class

    ''' <summary>The value lists of a grid, found by key (any case).</summary>
    Public Class ValueListsCollection
        Private ReadOnly m_Lists As New List(Of ValueList)

        Public Function Add(key As String) As ValueList
            Dim list As New ValueList(key)
            m_Lists.Add(list)
            Return list
        End Function

        Default Public ReadOnly Property Item(key As String) As ValueList
            Get
                For Each list As ValueList In m_Lists
                    If String.Equals(list.Key, key, StringComparison.OrdinalIgnoreCase) Then Return list
                Next
                Throw New ArgumentException("No value list with key '" & key & "'.")
            End Get
        End Property
    End Class

End Namespace
