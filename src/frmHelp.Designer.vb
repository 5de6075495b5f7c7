<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHelp
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            SingletonForms.frmHelp = Nothing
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
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(frmHelp))
        WebBrowser1 = New WebBrowser()
        ToolStrip1 = New ToolStrip()
        ToolStripButton1 = New ToolStripButton()
        ToolStripDropDownButton1 = New ToolStripDropDownButton()
        KnowledgeBaseToolStripMenuItem = New ToolStripMenuItem()
        VideosToolStripMenuItem = New ToolStripMenuItem()
        ForumToolStripMenuItem = New ToolStripMenuItem()
        ToolStripSeparator1 = New ToolStripSeparator()
        ViewInBrowserToolStripMenuItem = New ToolStripMenuItem()
        ToolStripSeparator2 = New ToolStripSeparator()
        VersionHistoryToolStripMenuItem = New ToolStripMenuItem()
        Timer1 = New Timer(components)
        ToolStrip1.SuspendLayout()
        SuspendLayout()
        ' 
        ' WebBrowser1
        ' 
        WebBrowser1.Dock = DockStyle.Fill
        WebBrowser1.Location = New Point(0, 25)
        WebBrowser1.MinimumSize = New Size(20, 20)
        WebBrowser1.Name = "WebBrowser1"
        WebBrowser1.Size = New Size(684, 483)
        WebBrowser1.TabIndex = 0
        ' 
        ' ToolStrip1
        ' 
        ToolStrip1.Items.AddRange(New ToolStripItem() {ToolStripButton1, ToolStripDropDownButton1})
        ToolStrip1.Location = New Point(0, 0)
        ToolStrip1.Name = "ToolStrip1"
        ToolStrip1.Size = New Size(684, 25)
        ToolStrip1.TabIndex = 1
        ToolStrip1.Text = "ToolStrip1"
        ' 
        ' ToolStripButton1
        ' 
        ToolStripButton1.Alignment = ToolStripItemAlignment.Right
        ToolStripButton1.DisplayStyle = ToolStripItemDisplayStyle.Text
        ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), Image)
        ToolStripButton1.ImageTransparentColor = Color.Magenta
        ToolStripButton1.Name = "ToolStripButton1"
        ToolStripButton1.Size = New Size(37, 22)
        ToolStripButton1.Text = "Close"
        ToolStripButton1.ToolTipText = "Close"
        ' 
        ' ToolStripDropDownButton1
        ' 
        ToolStripDropDownButton1.DropDownItems.AddRange(New ToolStripItem() {KnowledgeBaseToolStripMenuItem, VideosToolStripMenuItem, ForumToolStripMenuItem, ToolStripSeparator1, ViewInBrowserToolStripMenuItem, ToolStripSeparator2, VersionHistoryToolStripMenuItem})
        ToolStripDropDownButton1.ImageTransparentColor = Color.Magenta
        ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        ToolStripDropDownButton1.Size = New Size(121, 22)
        ToolStripDropDownButton1.Text = "More Help Resources"
        ' 
        ' KnowledgeBaseToolStripMenuItem
        ' 
        KnowledgeBaseToolStripMenuItem.Name = "KnowledgeBaseToolStripMenuItem"
        KnowledgeBaseToolStripMenuItem.Size = New Size(163, 22)
        KnowledgeBaseToolStripMenuItem.Text = "Knowledge Base"
        ' 
        ' VideosToolStripMenuItem
        ' 
        VideosToolStripMenuItem.Name = "VideosToolStripMenuItem"
        VideosToolStripMenuItem.Size = New Size(163, 22)
        VideosToolStripMenuItem.Text = "Videos"
        ' 
        ' ForumToolStripMenuItem
        ' 
        ForumToolStripMenuItem.Name = "ForumToolStripMenuItem"
        ForumToolStripMenuItem.Size = New Size(163, 22)
        ForumToolStripMenuItem.Text = "Forum"
        ' 
        ' ToolStripSeparator1
        ' 
        ToolStripSeparator1.Name = "ToolStripSeparator1"
        ToolStripSeparator1.Size = New Size(160, 6)
        ' 
        ' ViewInBrowserToolStripMenuItem
        ' 
        ViewInBrowserToolStripMenuItem.Name = "ViewInBrowserToolStripMenuItem"
        ViewInBrowserToolStripMenuItem.Size = New Size(163, 22)
        ViewInBrowserToolStripMenuItem.Text = "View In Browser"
        ' 
        ' ToolStripSeparator2
        ' 
        ToolStripSeparator2.Name = "ToolStripSeparator2"
        ToolStripSeparator2.Size = New Size(160, 6)
        ' 
        ' VersionHistoryToolStripMenuItem
        ' 
        VersionHistoryToolStripMenuItem.Name = "VersionHistoryToolStripMenuItem"
        VersionHistoryToolStripMenuItem.Size = New Size(163, 22)
        VersionHistoryToolStripMenuItem.Text = "Version History"
        ' 
        ' frmHelp
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(684, 508)
        Controls.Add(WebBrowser1)
        Controls.Add(ToolStrip1)
        Name = "frmHelp"
        StartPosition = FormStartPosition.CenterParent
        Text = "Ixrenia Help"
        TopMost = True
        ToolStrip1.ResumeLayout(False)
        ToolStrip1.PerformLayout()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents WebBrowser1 As WebBrowser
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents ToolStripButton1 As ToolStripButton
    Friend WithEvents ToolStripDropDownButton1 As ToolStripDropDownButton
    Friend WithEvents KnowledgeBaseToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents VersionHistoryToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents VideosToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ForumToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ViewInBrowserToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents Timer1 As Timer
End Class
