''' <summary>
''' Closes itself during Load, so showing it leaves no lasting window.
''' </summary>
Public Class frmDummy
    Private Sub frmDummy_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Close()
    End Sub
End Class
