''' <summary>
''' Stores a template ID and a save-as category and name for the form, exposed through Object-typed
''' properties that convert each assigned value into the Long or String field behind it.
''' </summary>
Public Class frmManager

    Private m_TempID As Long = 0
    Private m_SaveAsCategory As String = ""
    Private m_SaveAsName As String = ""

    Private m_Loading As Boolean = True

    Public Property [TemplateID]() As Object
        Get
            [TemplateID] = m_TempID
        End Get
        Set(value As Object)
            ' The Object value is converted to Long here, so a value that cannot be converted,
            ' such as non-numeric text, throws an InvalidCastException.
            m_TempID = [value]
        End Set
    End Property

    Public Property [SaveAsCategory]() As Object
        Get
            [SaveAsCategory] = m_SaveAsCategory
        End Get
        Set(value As Object)
            m_SaveAsCategory = [value]
        End Set
    End Property

    Public Property [SaveAsName]() As Object
        Get
            [SaveAsName] = m_SaveAsName
        End Get
        Set(value As Object)
            m_SaveAsName = [value]
        End Set
    End Property
    Private Sub LoadGrids()

    End Sub

End Class
