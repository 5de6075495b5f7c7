''' <summary>
''' Told by the version check that the server needs a newer add-in: says so and links to the page
''' in URLInfo.
''' </summary>
Public Class frmNewVersion

    Public Property URLInfo() As String
        Get
            Return lnkURL.Text
        End Get
        Set(ByVal value As String)
            lnkURL.Text = value & ""
        End Set
    End Property

    Private Sub lnkURL_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkURL.LinkClicked
        Try
            Process.Start(URLInfo)
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("ERROR", "frmNewVersion", ex.Message)
        End Try
    End Sub

End Class
