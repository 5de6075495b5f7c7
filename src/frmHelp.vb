''' <summary>
''' Shows help pages in an embedded browser, keeping the current address in URL so that the form's
''' Load handler and the view-in-browser item can reuse it. LoadURL stores an address and opens it.
''' Each help menu item calls Nav, which builds the address from the configured HelpURL value plus
''' "default.aspx?FormName=" and a page name; for example, Outlook.Forum gives HelpURL &amp;
''' "default.aspx?FormName=Outlook.Forum". Every navigation starts a one-second timer. When it
''' ticks, a browser whose Document is still Nothing is sent to the Outlook.Videos page, and then
''' the timer is switched off.
''' </summary>
Public Class frmHelp

    Public URL As String = ""

    Public Sub LoadURL(ThisUrl As String)
        URL = ThisUrl
        WebBrowser1.Navigate(ThisUrl, False)
    End Sub

    Private Sub frmHelp_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        WebBrowser1.Navigate(URL, False)
    End Sub

    Private Sub Nav(FormName As String)
        URL = AddinModule.GetConfigValue("HelpURL") & "default.aspx?FormName=" & FormName
        WebBrowser1.Navigate(URL, False)
    End Sub

    Private Sub KnowledgeBaseToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles KnowledgeBaseToolStripMenuItem.Click
        Nav("Outlook.KBBrowse")
    End Sub

    Private Sub VideosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles VideosToolStripMenuItem.Click
        Nav("Outlook.Videos")
    End Sub

    Private Sub ForumToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ForumToolStripMenuItem.Click
        Nav("Outlook.Forum")
    End Sub

    Private Sub VersionHistoryToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles VersionHistoryToolStripMenuItem.Click
        Nav("Outlook.VersionHistory")
    End Sub

    Private Sub ViewInBrowserToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ViewInBrowserToolStripMenuItem.Click
        Helpers.LaunchBrowser(URL)
    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        Me.Close()
    End Sub

    Private Sub WebBrowser1_Navigating(sender As Object, e As WebBrowserNavigatingEventArgs) Handles WebBrowser1.Navigating
        Timer1.Interval = 1000
        Timer1.Enabled = True

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        If WebBrowser1.Document Is Nothing Then
            Nav("Outlook.Videos")
        End If
        Timer1.Enabled = False
    End Sub
End Class
