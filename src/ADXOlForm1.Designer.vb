<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ADXOlForm1
    Inherits AddinExpress.OL.ADXOlForm

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.flpCommands = New System.Windows.Forms.FlowLayoutPanel
        Me.cmdFile = New System.Windows.Forms.Button
        Me.cmdFileToClient = New System.Windows.Forms.Button
        Me.cmdNewAction = New System.Windows.Forms.Button
        Me.cmdManage = New System.Windows.Forms.Button
        Me.cmdCheck = New System.Windows.Forms.Button
        Me.cmdRoutes = New System.Windows.Forms.Button
        Me.cmdAdvanced = New System.Windows.Forms.Button
        Me.flpState = New System.Windows.Forms.FlowLayoutPanel
        Me.lblStatus = New System.Windows.Forms.Label
        Me.lblDB = New System.Windows.Forms.Label
        Me.lnkAction = New System.Windows.Forms.LinkLabel
        Me.lblManual = New System.Windows.Forms.Label
        Me.pbProgress = New System.Windows.Forms.ProgressBar
        Me.lblProgress = New System.Windows.Forms.Label
        Me.lblUpload = New System.Windows.Forms.Label
        Me.flpCommands.SuspendLayout()
        Me.flpState.SuspendLayout()
        Me.SuspendLayout()
        '
        'flpCommands
        '
        Me.flpCommands.AutoSize = True
        Me.flpCommands.Dock = System.Windows.Forms.DockStyle.Top
        Me.flpCommands.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdFile, Me.cmdFileToClient, Me.cmdNewAction, Me.cmdManage, Me.cmdCheck, Me.cmdRoutes, Me.cmdAdvanced})
        Me.cmdFile.AutoSize = True
        Me.cmdFile.Text = "File Email"
        Me.cmdFileToClient.AutoSize = True
        Me.cmdFileToClient.Text = "File To Client..."
        Me.cmdNewAction.AutoSize = True
        Me.cmdNewAction.Text = "Move To New Action"
        Me.cmdManage.AutoSize = True
        Me.cmdManage.Text = "Manage Emails..."
        Me.cmdCheck.AutoSize = True
        Me.cmdCheck.Text = "Check Connection"
        Me.cmdRoutes.AutoSize = True
        Me.cmdRoutes.Text = "Routing Rules..."
        Me.cmdAdvanced.AutoSize = True
        Me.cmdAdvanced.Text = "Advanced..."
        '
        'flpState
        '
        Me.flpState.AutoSize = True
        Me.flpState.Dock = System.Windows.Forms.DockStyle.Top
        Me.flpState.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblStatus, Me.lblDB, Me.lnkAction, Me.lblManual, Me.pbProgress, Me.lblProgress, Me.lblUpload})
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Text = "Ixrenia: Waiting"
        Me.lblDB.AutoSize = True
        Me.lblDB.Text = "Database: ----"
        Me.lnkAction.AutoSize = True
        Me.lnkAction.Text = "Action ---  ----"
        Me.lnkAction.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.lblManual.AutoSize = True
        Me.pbProgress.Size = New System.Drawing.Size(150, 16)
        Me.pbProgress.Visible = False
        Me.lblProgress.AutoSize = True
        Me.lblUpload.AutoSize = True
        '
        'ADXOlForm1
        '
        Me.ClientSize = New System.Drawing.Size(700, 50)
        Me.Controls.Add(Me.flpState)
        Me.Controls.Add(Me.flpCommands)
        Me.Name = "ADXOlForm1"
        Me.Text = "Ixrenia"
        Me.flpCommands.ResumeLayout(False)
        Me.flpCommands.PerformLayout()
        Me.flpState.ResumeLayout(False)
        Me.flpState.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents flpCommands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents cmdFile As System.Windows.Forms.Button
    Friend WithEvents cmdFileToClient As System.Windows.Forms.Button
    Friend WithEvents cmdNewAction As System.Windows.Forms.Button
    Friend WithEvents cmdManage As System.Windows.Forms.Button
    Friend WithEvents cmdCheck As System.Windows.Forms.Button
    Friend WithEvents cmdRoutes As System.Windows.Forms.Button
    Friend WithEvents cmdAdvanced As System.Windows.Forms.Button
    Friend WithEvents flpState As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblDB As System.Windows.Forms.Label
    Friend WithEvents lnkAction As System.Windows.Forms.LinkLabel
    Friend WithEvents lblManual As System.Windows.Forms.Label
    Friend WithEvents pbProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents lblProgress As System.Windows.Forms.Label
    Friend WithEvents lblUpload As System.Windows.Forms.Label
End Class
