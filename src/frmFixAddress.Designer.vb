<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmFixAddress
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblClient = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblType = New System.Windows.Forms.Label()
        Me.txtEmail = New System.Windows.Forms.TextBox()
        Me.cmdRetry = New System.Windows.Forms.Button()
        Me.cmdIgnore = New System.Windows.Forms.Button()
        Me.cmdAbort = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Outlook cannot resolve this address for:"
        '
        'lblClient
        '
        Me.lblClient.AutoSize = True
        Me.lblClient.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblClient.Location = New System.Drawing.Point(12, 32)
        Me.lblClient.Name = "lblClient"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 60)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Line:"
        '
        'lblType
        '
        Me.lblType.AutoSize = True
        Me.lblType.Location = New System.Drawing.Point(50, 60)
        Me.lblType.Name = "lblType"
        '
        'txtEmail
        '
        Me.txtEmail.Location = New System.Drawing.Point(12, 82)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(330, 20)
        Me.txtEmail.TabIndex = 0
        '
        'cmdRetry
        '
        Me.cmdRetry.DialogResult = System.Windows.Forms.DialogResult.Retry
        Me.cmdRetry.Location = New System.Drawing.Point(105, 116)
        Me.cmdRetry.Name = "cmdRetry"
        Me.cmdRetry.Size = New System.Drawing.Size(75, 23)
        Me.cmdRetry.TabIndex = 1
        Me.cmdRetry.Text = "Try Again"
        '
        'cmdIgnore
        '
        Me.cmdIgnore.DialogResult = System.Windows.Forms.DialogResult.Ignore
        Me.cmdIgnore.Location = New System.Drawing.Point(186, 116)
        Me.cmdIgnore.Name = "cmdIgnore"
        Me.cmdIgnore.Size = New System.Drawing.Size(75, 23)
        Me.cmdIgnore.TabIndex = 2
        Me.cmdIgnore.Text = "Leave Out"
        '
        'cmdAbort
        '
        Me.cmdAbort.DialogResult = System.Windows.Forms.DialogResult.Abort
        Me.cmdAbort.Location = New System.Drawing.Point(267, 116)
        Me.cmdAbort.Name = "cmdAbort"
        Me.cmdAbort.Size = New System.Drawing.Size(75, 23)
        Me.cmdAbort.TabIndex = 3
        Me.cmdAbort.Text = "Abort"
        '
        'frmFixAddress
        '
        Me.AcceptButton = Me.cmdRetry
        Me.CancelButton = Me.cmdAbort
        Me.ClientSize = New System.Drawing.Size(354, 151)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblClient)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblType)
        Me.Controls.Add(Me.txtEmail)
        Me.Controls.Add(Me.cmdRetry)
        Me.Controls.Add(Me.cmdIgnore)
        Me.Controls.Add(Me.cmdAbort)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFixAddress"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Ixrenia Email - Address"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblClient As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents cmdRetry As System.Windows.Forms.Button
    Friend WithEvents cmdIgnore As System.Windows.Forms.Button
    Friend WithEvents cmdAbort As System.Windows.Forms.Button
End Class
