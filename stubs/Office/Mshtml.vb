' Stands in for the HTML editor of an Outlook inspector (mshtml): the document's selection and its
' text range, whose pasteHTML writes into the item's HTML body at the inspector's caret.
Namespace mshtml

    Public Class HTMLDocument
        Private ReadOnly m_Editor As Microsoft.Office.Interop.Outlook._Inspector

        Friend Sub New(editor As Microsoft.Office.Interop.Outlook._Inspector)
            m_Editor = editor
        End Sub

        Public ReadOnly Property selection As IHTMLSelectionObject
            Get
                Return New IHTMLSelectionObject(m_Editor)
            End Get
        End Property
    End Class

    Public Class IHTMLSelectionObject
        Private ReadOnly m_Editor As Microsoft.Office.Interop.Outlook._Inspector

        Friend Sub New(editor As Microsoft.Office.Interop.Outlook._Inspector)
            m_Editor = editor
        End Sub

        Public Function createRange() As Object
            Return New IHTMLTxtRange(m_Editor)
        End Function
    End Class

    Public Class IHTMLTxtRange
        Private ReadOnly m_Editor As Microsoft.Office.Interop.Outlook._Inspector

        Friend Sub New(editor As Microsoft.Office.Interop.Outlook._Inspector)
            m_Editor = editor
        End Sub

        Public ReadOnly Property text As String
            Get
                Return m_Editor.SelectedText()
            End Get
        End Property

        ''' <summary>Inserts this HTML at the caret and leaves the caret after it.</summary>
        Public Sub pasteHTML(html As String)
            m_Editor.InsertAtSelection(html, True)
            m_Editor.SelStart = m_Editor.SelEnd
        End Sub
    End Class

End Namespace
