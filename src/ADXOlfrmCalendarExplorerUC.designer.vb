Partial Class ADXOlfrmCalendarExplorerUC
    Inherits AddinExpress.OL.ADXOlForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents UserControl11 As ucCalendarExplorer

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.UserControl11 = New PrivoRio.ucCalendarExplorer()
        Me.SuspendLayout()
        '
        'UserControl11
        '
        Me.UserControl11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UserControl11.Location = New System.Drawing.Point(0, 0)
        Me.UserControl11.Name = "UserControl11"
        Me.UserControl11.Size = New System.Drawing.Size(380, 463)
        Me.UserControl11.TabIndex = 0
        '
        'ADXOlfrmCalendarExplorerUC
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(380, 463)
        Me.Controls.Add(Me.UserControl11)
        Me.Name = "ADXOlfrmCalendarExplorerUC"
        Me.Text = "Ixrenia Calendar Grid"
        Me.ResumeLayout(False)

    End Sub

End Class
