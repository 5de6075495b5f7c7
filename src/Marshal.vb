''' <summary>
''' Releases Outlook objects. A real COM object is handed on to the framework's Marshal; any other
''' object (the Outlook objects of a managed host) has no COM reference count, so 0 is returned.
''' </summary>
Module Marshal
    Public Function ReleaseComObject(ByVal o As Object) As Integer
        If o IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(o) Then Return Runtime.InteropServices.Marshal.ReleaseComObject(o)
        Return 0
    End Function

    Public Function FinalReleaseComObject(ByVal o As Object) As Integer
        If o IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(o) Then Return Runtime.InteropServices.Marshal.FinalReleaseComObject(o)
        Return 0
    End Function

    Public Function GetLastWin32Error() As Integer
        Return Runtime.InteropServices.Marshal.GetLastWin32Error()
    End Function
End Module
