' Stands in for the Word editor of an Outlook inspector (Microsoft.Office.Interop.Word): the document,
' its selection (InsertAfter, Collapse, GoTo), CheckSpelling and the custom spelling dictionaries. The
' selection acts on the item's body through the inspector's caret.
Namespace Microsoft.Office.Interop.Word

    Public Enum WdGoToItem
        wdGoToSection = 0
    End Enum

    Public Enum WdCollapseDirection
        wdCollapseEnd = 0
        wdCollapseStart = 1
    End Enum

    Public Class Document
        Friend ReadOnly Editor As Outlook._Inspector
        Private ReadOnly m_App As Application

        Friend Sub New(editor As Outlook._Inspector)
            Me.Editor = editor
            m_App = New Application(Me)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return m_App
            End Get
        End Property

        ''' <summary>Puts the caret at the start of the body (the mail's first section).</summary>
        Public Sub [GoTo](Optional What As Object = Nothing, Optional Which As Object = Nothing)
            Editor.SelStart = -1
            Editor.SelEnd = -1
        End Sub

        ''' <summary>Word's own spelling check: there is no speller here, so the document is left as it is.</summary>
        Public Sub CheckSpelling()
        End Sub
    End Class

    Public Class Application
        Private ReadOnly m_Doc As Document
        Private ReadOnly m_Selection As Selection
        Private Shared ReadOnly s_Dictionaries As New Dictionaries()

        Friend Sub New(doc As Document)
            m_Doc = doc
            m_Selection = New Selection(doc)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Selection As Selection
            Get
                Return m_Selection
            End Get
        End Property

        ''' <summary>The caret is in the body, never in the header fields.</summary>
        Public ReadOnly Property FocusInMailHeader As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property CustomDictionaries As Dictionaries
            Get
                Return s_Dictionaries
            End Get
        End Property
    End Class

    Public Class Selection
        Private ReadOnly m_Doc As Document

        Friend Sub New(doc As Document)
            m_Doc = doc
        End Sub

        Public ReadOnly Property Document As Document
            Get
                Return m_Doc
            End Get
        End Property

        Public ReadOnly Property Text As String
            Get
                Return m_Doc.Editor.SelectedText()
            End Get
        End Property

        ''' <summary>Inserts text after the selection and extends the selection over it.</summary>
        Public Sub InsertAfter(Text As String)
            m_Doc.Editor.InsertAtSelection(Text, False)
        End Sub

        Public Sub Collapse(Optional Direction As Object = Nothing)
            If Direction IsNot Nothing AndAlso CInt(Direction) = WdCollapseDirection.wdCollapseStart Then
                m_Doc.Editor.SelEnd = m_Doc.Editor.SelStart
            Else
                m_Doc.Editor.SelStart = m_Doc.Editor.SelEnd
            End If
        End Sub
    End Class

    Public Class Dictionaries
        Private ReadOnly m_List As New List(Of Dictionary)
        Private m_Active As Dictionary

        Public Property ActiveCustomDictionary As Dictionary
            Get
                Return m_Active
            End Get
            Set(value As Dictionary)
                m_Active = value
            End Set
        End Property

        Public Function Add(FileName As String) As Dictionary
            Dim d = New Dictionary(FileName)
            m_List.Add(d)
            Return d
        End Function
    End Class

    Public Class Dictionary
        Private ReadOnly m_Path As String

        Friend Sub New(path As String)
            m_Path = path
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return IO.Path.GetFileName(m_Path)
            End Get
        End Property

        Public ReadOnly Property Path As String
            Get
                Return IO.Path.GetDirectoryName(m_Path)
            End Get
        End Property
    End Class

End Namespace
