''' <summary>
''' Asks what to do with a recipient address Outlook cannot resolve: Retry with the address as
''' edited here (read back from EmailAdd), Ignore to leave it out, or Abort.
''' </summary>
Public Class frmFixAddress

    ''' <summary>"To", "CC" or "Bcc": the line the address was meant for.</summary>
    Public Property SetType() As String
        Get
            Return lblType.Text
        End Get
        Set(ByVal value As String)
            lblType.Text = value
        End Set
    End Property

    Public Property ClientName() As String
        Get
            Return lblClient.Text
        End Get
        Set(ByVal value As String)
            lblClient.Text = value
        End Set
    End Property

    Public Property EmailAdd() As String
        Get
            Return txtEmail.Text.Trim
        End Get
        Set(ByVal value As String)
            txtEmail.Text = value
        End Set
    End Property

    Private Sub txtEmail_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmail.TextChanged
        cmdRetry.Enabled = (txtEmail.Text.Trim <> "")
    End Sub
End Class
