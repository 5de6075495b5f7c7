' Stand-in for the cloud web service's reading of the add-in's SqlParameterModel arrays: values by
' parameter name, with or without "@", in any case; empty slots (Nothing) are skipped.
Imports PrivoRio.SRData

Namespace Global.CloudService

    Public Class CloudParams
        Private ReadOnly m_Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(models As IEnumerable(Of SqlParameterModel))
            If models Is Nothing Then Return
            For Each m As SqlParameterModel In models
                If m IsNot Nothing AndAlso m.ParameterName IsNot Nothing Then m_Values(m.ParameterName.TrimStart("@"c)) = m.ParameterValue
            Next
        End Sub

        Public Function Has(name As String) As Boolean
            Return m_Values.ContainsKey(name.TrimStart("@"c))
        End Function

        ''' <summary>The value sent under that name, or Nothing.</summary>
        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Dim v As Object = Nothing
                m_Values.TryGetValue(name.TrimStart("@"c), v)
                If IsDBNull(v) Then Return Nothing
                Return v
            End Get
        End Property

        Public Function Text(name As String) As String
            Dim v As Object = Item(name)
            Return If(v Is Nothing, "", CStr(v))
        End Function

        Public Function Number(name As String) As Long
            Dim v As Object = Item(name)
            If v Is Nothing OrElse Not IsNumeric(v) Then Return 0
            Return CLng(v)
        End Function

        ''' <summary>The parameters as CrmStore takes them ("@Name" keys).</summary>
        Public Function ToStore() As Dictionary(Of String, Object)
            Dim d As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For Each kv In m_Values
                d("@" & kv.Key) = kv.Value
            Next
            Return d
        End Function
    End Class
End Namespace
