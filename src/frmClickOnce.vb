''' <summary>
''' The update window that frmAdvanced's UpdateFormToolStripMenuItem_Click opens before it closes
''' itself. That handler only creates and shows it, so it is a plain window with its caption.
''' </summary>
Public Class frmClickOnce
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Me.Text = "Check For Update"
    End Sub
End Class
