<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMoveEmails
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
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMoveEmails))
        Me.ugEmails = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.wbEmail = New System.Windows.Forms.WebBrowser()
        Me.txtInfo = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.cmdViewExisting = New System.Windows.Forms.Button()
        Me.cmdHelp = New System.Windows.Forms.Button()
        Me.txtActionID = New System.Windows.Forms.TextBox()
        Me.rbRemove = New System.Windows.Forms.RadioButton()
        Me.rbMoveToExisting = New System.Windows.Forms.RadioButton()
        Me.rbToNew = New System.Windows.Forms.RadioButton()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cmdViewAction = New System.Windows.Forms.Button()
        Me.lblHelp = New System.Windows.Forms.Label()
        Me.cmdGo = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.wbMSG = New System.Windows.Forms.WebBrowser()
        CType(Me.ugEmails, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ugEmails
        '
        Appearance1.BackColor = System.Drawing.SystemColors.Window
        Appearance1.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.ugEmails.DisplayLayout.Appearance = Appearance1
        Me.ugEmails.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
        Me.ugEmails.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.ugEmails.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Appearance4.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance4.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance4.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance4.BorderColor = System.Drawing.SystemColors.Window
        Me.ugEmails.DisplayLayout.GroupByBox.Appearance = Appearance4
        Appearance7.ForeColor = System.Drawing.SystemColors.GrayText
        Me.ugEmails.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance7
        Me.ugEmails.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance8.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance8.BackColor2 = System.Drawing.SystemColors.Control
        Appearance8.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance8.ForeColor = System.Drawing.SystemColors.GrayText
        Me.ugEmails.DisplayLayout.GroupByBox.PromptAppearance = Appearance8
        Me.ugEmails.DisplayLayout.MaxColScrollRegions = 1
        Me.ugEmails.DisplayLayout.MaxRowScrollRegions = 1
        Appearance5.BackColor = System.Drawing.SystemColors.Window
        Appearance5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ugEmails.DisplayLayout.Override.ActiveCellAppearance = Appearance5
        Appearance6.BackColor = System.Drawing.SystemColors.Highlight
        Appearance6.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.ugEmails.DisplayLayout.Override.ActiveRowAppearance = Appearance6
        Me.ugEmails.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
        Me.ugEmails.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
        Me.ugEmails.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[True]
        Me.ugEmails.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.ugEmails.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        Appearance10.BackColor = System.Drawing.SystemColors.Window
        Me.ugEmails.DisplayLayout.Override.CardAreaAppearance = Appearance10
        Appearance3.BorderColor = System.Drawing.Color.Silver
        Appearance3.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.ugEmails.DisplayLayout.Override.CellAppearance = Appearance3
        Me.ugEmails.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        Me.ugEmails.DisplayLayout.Override.CellPadding = 0
        Appearance14.BackColor = System.Drawing.Color.MistyRose
        Me.ugEmails.DisplayLayout.Override.DataErrorRowAppearance = Appearance14
        Appearance15.BackColor = System.Drawing.SystemColors.Control
        Appearance15.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance15.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance15.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance15.BorderColor = System.Drawing.SystemColors.Window
        Me.ugEmails.DisplayLayout.Override.GroupByRowAppearance = Appearance15
        Appearance11.TextHAlignAsString = "Left"
        Me.ugEmails.DisplayLayout.Override.HeaderAppearance = Appearance11
        Me.ugEmails.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Me.ugEmails.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Appearance2.BackColor = System.Drawing.SystemColors.Window
        Appearance2.BorderColor = System.Drawing.Color.Silver
        Me.ugEmails.DisplayLayout.Override.RowAppearance = Appearance2
        Me.ugEmails.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[True]
        Me.ugEmails.DisplayLayout.Override.SupportDataErrorInfo = Infragistics.Win.UltraWinGrid.SupportDataErrorInfo.RowsAndCells
        Appearance16.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ugEmails.DisplayLayout.Override.TemplateAddRowAppearance = Appearance16
        Me.ugEmails.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.ugEmails.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.ugEmails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ugEmails.Location = New System.Drawing.Point(10, 23)
        Me.ugEmails.Name = "ugEmails"
        Me.ugEmails.Size = New System.Drawing.Size(664, 134)
        Me.ugEmails.TabIndex = 2
        Me.ugEmails.Text = "UltraGrid1"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.wbEmail)
        Me.GroupBox2.Controls.Add(Me.txtInfo)
        Me.GroupBox2.Controls.Add(Me.Panel2)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(5, 5)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(10)
        Me.GroupBox2.Size = New System.Drawing.Size(684, 223)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Preview"
        '
        'wbEmail
        '
        Me.wbEmail.AllowNavigation = False
        Me.wbEmail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbEmail.IsWebBrowserContextMenuEnabled = False
        Me.wbEmail.Location = New System.Drawing.Point(10, 105)
        Me.wbEmail.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wbEmail.Name = "wbEmail"
        Me.wbEmail.Size = New System.Drawing.Size(664, 108)
        Me.wbEmail.TabIndex = 0
        '
        'txtInfo
        '
        Me.txtInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtInfo.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtInfo.Location = New System.Drawing.Point(10, 66)
        Me.txtInfo.Multiline = True
        Me.txtInfo.Name = "txtInfo"
        Me.txtInfo.ReadOnly = True
        Me.txtInfo.Size = New System.Drawing.Size(664, 39)
        Me.txtInfo.TabIndex = 1
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ugEmails)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(5, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(10)
        Me.GroupBox1.Size = New System.Drawing.Size(684, 167)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Related Emails"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cmdViewExisting)
        Me.GroupBox3.Controls.Add(Me.cmdHelp)
        Me.GroupBox3.Controls.Add(Me.txtActionID)
        Me.GroupBox3.Controls.Add(Me.rbRemove)
        Me.GroupBox3.Controls.Add(Me.rbMoveToExisting)
        Me.GroupBox3.Controls.Add(Me.rbToNew)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox3.Location = New System.Drawing.Point(10, 16)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(684, 73)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "What operation would you like to do with the selected emails?"
        '
        'cmdViewExisting
        '
        Me.cmdViewExisting.Image = CType(resources.GetObject("cmdViewExisting.Image"), System.Drawing.Image)
        Me.cmdViewExisting.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdViewExisting.Location = New System.Drawing.Point(624, 29)
        Me.cmdViewExisting.Name = "cmdViewExisting"
        Me.cmdViewExisting.Size = New System.Drawing.Size(22, 24)
        Me.cmdViewExisting.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.cmdViewExisting, "View the entered existing action")
        Me.cmdViewExisting.UseVisualStyleBackColor = True
        '
        'cmdHelp
        '
        Me.cmdHelp.Image = My.Resources.Resources.Help
        Me.cmdHelp.Location = New System.Drawing.Point(647, 29)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(22, 24)
        Me.cmdHelp.TabIndex = 4
        Me.cmdHelp.UseVisualStyleBackColor = True
        '
        'txtActionID
        '
        Me.txtActionID.Location = New System.Drawing.Point(538, 31)
        Me.txtActionID.Name = "txtActionID"
        Me.txtActionID.Size = New System.Drawing.Size(82, 20)
        Me.txtActionID.TabIndex = 3
        '
        'rbRemove
        '
        Me.rbRemove.AutoSize = True
        Me.rbRemove.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.rbRemove.Location = New System.Drawing.Point(31, 33)
        Me.rbRemove.Name = "rbRemove"
        Me.rbRemove.Size = New System.Drawing.Size(120, 17)
        Me.rbRemove.TabIndex = 2
        Me.rbRemove.Text = "Remove from action"
        Me.rbRemove.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rbRemove.UseVisualStyleBackColor = True
        '
        'rbMoveToExisting
        '
        Me.rbMoveToExisting.AutoSize = True
        Me.rbMoveToExisting.Location = New System.Drawing.Point(369, 33)
        Me.rbMoveToExisting.Name = "rbMoveToExisting"
        Me.rbMoveToExisting.Size = New System.Drawing.Size(163, 17)
        Me.rbMoveToExisting.TabIndex = 1
        Me.rbMoveToExisting.Text = "Move To This Existing Action"
        Me.rbMoveToExisting.UseVisualStyleBackColor = True
        '
        'rbToNew
        '
        Me.rbToNew.AutoSize = True
        Me.rbToNew.Checked = True
        Me.rbToNew.Location = New System.Drawing.Point(197, 33)
        Me.rbToNew.Name = "rbToNew"
        Me.rbToNew.Size = New System.Drawing.Size(126, 17)
        Me.rbToNew.TabIndex = 0
        Me.rbToNew.TabStop = True
        Me.rbToNew.Text = "Move To New Action"
        Me.rbToNew.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer1.Panel1.Padding = New System.Windows.Forms.Padding(5)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.GroupBox3)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Panel1)
        Me.SplitContainer1.Panel2.Padding = New System.Windows.Forms.Padding(10)
        Me.SplitContainer1.Size = New System.Drawing.Size(704, 557)
        Me.SplitContainer1.SplitterDistance = 424
        Me.SplitContainer1.TabIndex = 5
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(5, 5)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.GroupBox2)
        Me.SplitContainer2.Panel1.Padding = New System.Windows.Forms.Padding(5)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.GroupBox1)
        Me.SplitContainer2.Panel2.Padding = New System.Windows.Forms.Padding(5)
        Me.SplitContainer2.Size = New System.Drawing.Size(694, 414)
        Me.SplitContainer2.SplitterDistance = 233
        Me.SplitContainer2.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cmdViewAction)
        Me.Panel1.Controls.Add(Me.lblHelp)
        Me.Panel1.Controls.Add(Me.cmdGo)
        Me.Panel1.Controls.Add(Me.cmdCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(10, 89)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(684, 30)
        Me.Panel1.TabIndex = 2
        '
        'cmdViewAction
        '
        Me.cmdViewAction.Image = CType(resources.GetObject("cmdViewAction.Image"), System.Drawing.Image)
        Me.cmdViewAction.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdViewAction.Location = New System.Drawing.Point(2, 3)
        Me.cmdViewAction.Name = "cmdViewAction"
        Me.cmdViewAction.Size = New System.Drawing.Size(70, 25)
        Me.cmdViewAction.TabIndex = 4
        Me.cmdViewAction.Text = "View"
        Me.cmdViewAction.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.cmdViewAction, "View this Action")
        Me.cmdViewAction.UseVisualStyleBackColor = True
        '
        'lblHelp
        '
        Me.lblHelp.Location = New System.Drawing.Point(78, 5)
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Size = New System.Drawing.Size(441, 20)
        Me.lblHelp.TabIndex = 3
        Me.lblHelp.Text = "This will remove the xx selected emails from the action."
        Me.lblHelp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdGo
        '
        Me.cmdGo.Image = CType(resources.GetObject("cmdGo.Image"), System.Drawing.Image)
        Me.cmdGo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdGo.Location = New System.Drawing.Point(525, 3)
        Me.cmdGo.Name = "cmdGo"
        Me.cmdGo.Size = New System.Drawing.Size(70, 25)
        Me.cmdGo.TabIndex = 2
        Me.cmdGo.Text = "Go"
        Me.ToolTip1.SetToolTip(Me.cmdGo, "Perfom the selected operation on the selected emails")
        Me.cmdGo.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdCancel.Location = New System.Drawing.Point(610, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(70, 25)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "  Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel and close")
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.PictureBox1)
        Me.Panel2.Controls.Add(Me.wbMSG)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(10, 23)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(664, 43)
        Me.Panel2.TabIndex = 4
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(4, 4)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(37, 35)
        Me.PictureBox1.TabIndex = 4
        Me.PictureBox1.TabStop = False
        '
        'wbMSG
        '
        Me.wbMSG.AllowNavigation = False
        Me.wbMSG.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbMSG.IsWebBrowserContextMenuEnabled = False
        Me.wbMSG.Location = New System.Drawing.Point(0, 0)
        Me.wbMSG.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wbMSG.Name = "wbMSG"
        Me.wbMSG.ScrollBarsEnabled = False
        Me.wbMSG.Size = New System.Drawing.Size(664, 43)
        Me.wbMSG.TabIndex = 5
        '
        'frmMoveEmails
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(704, 557)
        Me.Controls.Add(Me.SplitContainer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmMoveEmails"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Manage Emails"
        CType(Me.ugEmails, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ugEmails As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents wbEmail As System.Windows.Forms.WebBrowser
    Friend WithEvents txtInfo As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents rbRemove As System.Windows.Forms.RadioButton
    Friend WithEvents rbMoveToExisting As System.Windows.Forms.RadioButton
    Friend WithEvents rbToNew As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents txtActionID As System.Windows.Forms.TextBox
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdGo As System.Windows.Forms.Button
    Friend WithEvents lblHelp As System.Windows.Forms.Label
    Friend WithEvents cmdViewAction As System.Windows.Forms.Button
    Friend WithEvents cmdViewExisting As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents wbMSG As System.Windows.Forms.WebBrowser
End Class
