<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNewVersion
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.lblMessage = New System.Windows.Forms.Label
        Me.lnkURL = New System.Windows.Forms.LinkLabel
        Me.cmdOK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(12, 12)
        Me.lblMessage.Size = New System.Drawing.Size(360, 40)
        Me.lblMessage.Text = "A newer version of the Ixrenia Outlook add-in is required." & vbCrLf & "Please see the page below to update it."
        '
        'lnkURL
        '
        Me.lnkURL.Location = New System.Drawing.Point(12, 56)
        Me.lnkURL.Size = New System.Drawing.Size(360, 20)
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(297, 86)
        Me.cmdOK.Text = "OK"
        '
        'frmNewVersion
        '
        Me.AcceptButton = Me.cmdOK
        Me.ClientSize = New System.Drawing.Size(384, 121)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.lnkURL)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNewVersion"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Ixrenia"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents lnkURL As System.Windows.Forms.LinkLabel
    Friend WithEvents cmdOK As System.Windows.Forms.Button
End Class
