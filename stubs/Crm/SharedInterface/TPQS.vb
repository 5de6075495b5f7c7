' Stand-in for the desktop CRM's shared library SharedInterface: TPQS, which encodes a value the
' add-in passes on the CRM program's command line (IxreniaDataProvider: "DELETEACTIONID:" & MakeTP).
' The encoding is this stand-in's own, plain and reversible: the UTF-8 bytes of the value, each
' XORed with the UTF-8 bytes of OLSalt & ":" & Kind taken in turn, written as upper-case hex.
' XORing the hex-decoded bytes with the same key gives the value back.
Namespace SharedInterface

    Public Class TPQS

        Private m_OLSalt As String = ""

        Public Sub New()
        End Sub

        ''' <summary>The salt both sides agree on; the add-in sets it to its IPC channel URI.</summary>
        Public Property OLSalt() As String
            Get
                Return m_OLSalt
            End Get
            Set(ByVal value As String)
                m_OLSalt = value & ""
            End Set
        End Property

        ''' <summary>Encodes Value for the purpose named by Kind (the add-in passes "TP").</summary>
        Public Function MakeTP(ByVal Value As String, ByVal Kind As String) As String
            Dim key() As Byte = System.Text.Encoding.UTF8.GetBytes(m_OLSalt & ":" & Kind)
            Dim data() As Byte = System.Text.Encoding.UTF8.GetBytes(Value & "")
            Dim sb As New System.Text.StringBuilder(data.Length * 2)
            For i As Integer = 0 To data.Length - 1
                sb.Append((data(i) Xor key(i Mod key.Length)).ToString("X2"))
            Next
            Return sb.ToString
        End Function

    End Class

End Namespace
