<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmJXRoutes_Edit
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmJXRoutes_Edit))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsClose = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsSave = New System.Windows.Forms.ToolStripButton()
        Me.txtSubject = New System.Windows.Forms.TextBox()
        Me.lblSubject = New System.Windows.Forms.Label()
        Me.lblClient = New System.Windows.Forms.Label()
        Me.txtClient = New System.Windows.Forms.TextBox()
        Me.txtAfterText = New System.Windows.Forms.TextBox()
        Me.lblBetween = New System.Windows.Forms.Label()
        Me.lblBefore = New System.Windows.Forms.Label()
        Me.txtPhoneAddress = New System.Windows.Forms.TextBox()
        Me.cmdSearchClient = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.gbRouteBy = New System.Windows.Forms.GroupBox()
        Me.pnlRouteAddress = New System.Windows.Forms.Panel()
        Me.txtRouteByText = New System.Windows.Forms.TextBox()
        Me.lblRouteBySender = New System.Windows.Forms.Label()
        Me.pnlClient = New System.Windows.Forms.Panel()
        Me.pnlSubjectContains = New System.Windows.Forms.Panel()
        Me.gbPhone = New System.Windows.Forms.GroupBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbRouteBy.SuspendLayout()
        Me.pnlRouteAddress.SuspendLayout()
        Me.pnlClient.SuspendLayout()
        Me.pnlSubjectContains.SuspendLayout()
        Me.gbPhone.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsClose, Me.ToolStripSeparator2, Me.tsSave, Me.ToolStripButton1})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(590, 25)
        Me.ToolStrip1.TabIndex = 6
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tsClose
        '
        Me.tsClose.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsClose.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsClose.Image = CType(resources.GetObject("tsClose.Image"), System.Drawing.Image)
        Me.tsClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsClose.Name = "tsClose"
        Me.tsClose.Size = New System.Drawing.Size(43, 22)
        Me.tsClose.Text = "Cancel"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'tsSave
        '
        Me.tsSave.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsSave.Image = My.Resources.Resources.saveHS
        Me.tsSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsSave.Name = "tsSave"
        Me.tsSave.Size = New System.Drawing.Size(90, 22)
        Me.tsSave.Text = "Save && Close"
        Me.tsSave.ToolTipText = "Save This Ixrenia Route"
        '
        'txtSubject
        '
        Me.txtSubject.Location = New System.Drawing.Point(142, 3)
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Size = New System.Drawing.Size(186, 20)
        Me.txtSubject.TabIndex = 0
        '
        'lblSubject
        '
        Me.lblSubject.AutoSize = True
        Me.lblSubject.Location = New System.Drawing.Point(13, 6)
        Me.lblSubject.Name = "lblSubject"
        Me.lblSubject.Size = New System.Drawing.Size(122, 13)
        Me.lblSubject.TabIndex = 14
        Me.lblSubject.Text = "Where Subject Contains"
        '
        'lblClient
        '
        Me.lblClient.AutoSize = True
        Me.lblClient.Location = New System.Drawing.Point(32, 6)
        Me.lblClient.Name = "lblClient"
        Me.lblClient.Size = New System.Drawing.Size(104, 13)
        Me.lblClient.TabIndex = 31
        Me.lblClient.Text = "Route To This Client"
        '
        'txtClient
        '
        Me.txtClient.Location = New System.Drawing.Point(142, 3)
        Me.txtClient.Name = "txtClient"
        Me.txtClient.Size = New System.Drawing.Size(186, 20)
        Me.txtClient.TabIndex = 0
        '
        'txtAfterText
        '
        Me.txtAfterText.Location = New System.Drawing.Point(279, 65)
        Me.txtAfterText.Name = "txtAfterText"
        Me.txtAfterText.Size = New System.Drawing.Size(166, 20)
        Me.txtAfterText.TabIndex = 1
        '
        'lblBetween
        '
        Me.lblBetween.AutoSize = True
        Me.lblBetween.Location = New System.Drawing.Point(16, 68)
        Me.lblBetween.Name = "lblBetween"
        Me.lblBetween.Size = New System.Drawing.Size(262, 13)
        Me.lblBetween.TabIndex = 33
        Me.lblBetween.Text = "The Phone Number Always Occurs After What Word?"
        '
        'lblBefore
        '
        Me.lblBefore.AutoSize = True
        Me.lblBefore.Location = New System.Drawing.Point(16, 38)
        Me.lblBefore.Name = "lblBefore"
        Me.lblBefore.Size = New System.Drawing.Size(229, 13)
        Me.lblBefore.TabIndex = 31
        Me.lblBefore.Text = "Messages Are Sent From What Email Address?"
        '
        'txtPhoneAddress
        '
        Me.txtPhoneAddress.Location = New System.Drawing.Point(279, 35)
        Me.txtPhoneAddress.Name = "txtPhoneAddress"
        Me.txtPhoneAddress.Size = New System.Drawing.Size(166, 20)
        Me.txtPhoneAddress.TabIndex = 0
        '
        'cmdSearchClient
        '
        Me.cmdSearchClient.Image = CType(resources.GetObject("cmdSearchClient.Image"), System.Drawing.Image)
        Me.cmdSearchClient.Location = New System.Drawing.Point(338, 2)
        Me.cmdSearchClient.Name = "cmdSearchClient"
        Me.cmdSearchClient.Size = New System.Drawing.Size(28, 23)
        Me.cmdSearchClient.TabIndex = 30
        Me.cmdSearchClient.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(55, 243)
        Me.PictureBox1.TabIndex = 39
        Me.PictureBox1.TabStop = False
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowser1.Location = New System.Drawing.Point(55, 0)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.ScrollBarsEnabled = False
        Me.WebBrowser1.Size = New System.Drawing.Size(535, 243)
        Me.WebBrowser1.TabIndex = 38
        '
        'gbRouteBy
        '
        Me.gbRouteBy.Controls.Add(Me.pnlRouteAddress)
        Me.gbRouteBy.Controls.Add(Me.pnlClient)
        Me.gbRouteBy.Controls.Add(Me.pnlSubjectContains)
        Me.gbRouteBy.Location = New System.Drawing.Point(529, 45)
        Me.gbRouteBy.Name = "gbRouteBy"
        Me.gbRouteBy.Size = New System.Drawing.Size(475, 104)
        Me.gbRouteBy.TabIndex = 1
        Me.gbRouteBy.TabStop = False
        Me.gbRouteBy.Text = "Route By xxx"
        '
        'pnlRouteAddress
        '
        Me.pnlRouteAddress.Controls.Add(Me.txtRouteByText)
        Me.pnlRouteAddress.Controls.Add(Me.lblRouteBySender)
        Me.pnlRouteAddress.Location = New System.Drawing.Point(32, 27)
        Me.pnlRouteAddress.Name = "pnlRouteAddress"
        Me.pnlRouteAddress.Size = New System.Drawing.Size(413, 30)
        Me.pnlRouteAddress.TabIndex = 38
        '
        'txtRouteByText
        '
        Me.txtRouteByText.Location = New System.Drawing.Point(142, 3)
        Me.txtRouteByText.Name = "txtRouteByText"
        Me.txtRouteByText.Size = New System.Drawing.Size(186, 20)
        Me.txtRouteByText.TabIndex = 0
        '
        'lblRouteBySender
        '
        Me.lblRouteBySender.Location = New System.Drawing.Point(0, 6)
        Me.lblRouteBySender.Name = "lblRouteBySender"
        Me.lblRouteBySender.Size = New System.Drawing.Size(135, 13)
        Me.lblRouteBySender.TabIndex = 34
        Me.lblRouteBySender.Text = "Senders Email Address"
        Me.lblRouteBySender.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pnlClient
        '
        Me.pnlClient.Controls.Add(Me.txtClient)
        Me.pnlClient.Controls.Add(Me.lblClient)
        Me.pnlClient.Controls.Add(Me.cmdSearchClient)
        Me.pnlClient.Location = New System.Drawing.Point(32, 57)
        Me.pnlClient.Name = "pnlClient"
        Me.pnlClient.Size = New System.Drawing.Size(413, 30)
        Me.pnlClient.TabIndex = 38
        '
        'pnlSubjectContains
        '
        Me.pnlSubjectContains.Controls.Add(Me.txtSubject)
        Me.pnlSubjectContains.Controls.Add(Me.lblSubject)
        Me.pnlSubjectContains.Location = New System.Drawing.Point(32, 14)
        Me.pnlSubjectContains.Name = "pnlSubjectContains"
        Me.pnlSubjectContains.Size = New System.Drawing.Size(413, 10)
        Me.pnlSubjectContains.TabIndex = 38
        Me.pnlSubjectContains.Visible = False
        '
        'gbPhone
        '
        Me.gbPhone.Controls.Add(Me.txtAfterText)
        Me.gbPhone.Controls.Add(Me.lblBefore)
        Me.gbPhone.Controls.Add(Me.lblBetween)
        Me.gbPhone.Controls.Add(Me.txtPhoneAddress)
        Me.gbPhone.Location = New System.Drawing.Point(48, 45)
        Me.gbPhone.Name = "gbPhone"
        Me.gbPhone.Size = New System.Drawing.Size(475, 108)
        Me.gbPhone.TabIndex = 0
        Me.gbPhone.TabStop = False
        Me.gbPhone.Text = "Route To Clients By Phone Number"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.WebBrowser1)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 181)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(590, 243)
        Me.Panel1.TabIndex = 40
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = My.Resources.Resources.Help
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton1.Text = "ToolStripButton1"
        '
        'frmJXRoutes_Edit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(590, 424)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.gbRouteBy)
        Me.Controls.Add(Me.gbPhone)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmJXRoutes_Edit"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Ixrenia Routing"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbRouteBy.ResumeLayout(False)
        Me.pnlRouteAddress.ResumeLayout(False)
        Me.pnlRouteAddress.PerformLayout()
        Me.pnlClient.ResumeLayout(False)
        Me.pnlClient.PerformLayout()
        Me.pnlSubjectContains.ResumeLayout(False)
        Me.pnlSubjectContains.PerformLayout()
        Me.gbPhone.ResumeLayout(False)
        Me.gbPhone.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tsSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents txtSubject As System.Windows.Forms.TextBox
    Friend WithEvents lblSubject As System.Windows.Forms.Label
    Friend WithEvents cmdSearchClient As System.Windows.Forms.Button
    Friend WithEvents lblClient As System.Windows.Forms.Label
    Friend WithEvents txtClient As System.Windows.Forms.TextBox
    Friend WithEvents txtAfterText As System.Windows.Forms.TextBox
    Friend WithEvents lblBetween As System.Windows.Forms.Label
    Friend WithEvents lblBefore As System.Windows.Forms.Label
    Friend WithEvents txtPhoneAddress As System.Windows.Forms.TextBox
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblRouteBySender As System.Windows.Forms.Label
    Friend WithEvents txtRouteByText As System.Windows.Forms.TextBox
    Friend WithEvents gbPhone As System.Windows.Forms.GroupBox
    Friend WithEvents gbRouteBy As System.Windows.Forms.GroupBox
    Friend WithEvents pnlSubjectContains As System.Windows.Forms.Panel
    Friend WithEvents pnlClient As System.Windows.Forms.Panel
    Friend WithEvents pnlRouteAddress As System.Windows.Forms.Panel
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents tsClose As System.Windows.Forms.ToolStripButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
End Class
