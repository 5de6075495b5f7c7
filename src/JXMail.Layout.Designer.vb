Partial Class JXMail
    Inherits AddinExpress.OL.ADXOlForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim ToolStripButton7 As System.Windows.Forms.ToolStripButton
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(JXMail))
        Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance22 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        TS = New System.Windows.Forms.ToolStrip
        TSMerge = New System.Windows.Forms.ToolStripButton
        TSFirst = New System.Windows.Forms.ToolStripButton
        TSPrev = New System.Windows.Forms.ToolStripButton
        TSCounter = New System.Windows.Forms.ToolStripLabel
        TSNext = New System.Windows.Forms.ToolStripButton
        TSLast = New System.Windows.Forms.ToolStripButton
        ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        TSMergeAndSend = New System.Windows.Forms.ToolStripButton
        ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        ToolStripSplitButton1 = New System.Windows.Forms.ToolStripSplitButton
        SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        SaveAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        ToolStripButton1 = New System.Windows.Forms.ToolStripButton
        ToolStripButton2 = New System.Windows.Forms.ToolStripButton
        ToolStripButton4 = New System.Windows.Forms.ToolStripButton
        ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        ToolStripButton3 = New System.Windows.Forms.ToolStripButton
        tsbHelp = New System.Windows.Forms.ToolStripDropDownButton
        VideosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        GlobalEmailWizardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        MoreToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        KnowledgeBaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        EmailHandlingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        EmailToolbarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        MoreToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        OnLineHepToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        CopyEmailBodyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        tsReplaceSig = New System.Windows.Forms.ToolStripMenuItem
        ToolStripButton6 = New System.Windows.Forms.ToolStripButton
        TabControl1 = New System.Windows.Forms.TabControl
        TabPage1 = New System.Windows.Forms.TabPage
        ListBox1 = New System.Windows.Forms.ListBox
        UltraExpandableGroupBox1 = New Infragistics.Win.Misc.UltraExpandableGroupBox
        UltraExpandableGroupBoxPanel1 = New Infragistics.Win.Misc.UltraExpandableGroupBoxPanel
        cmdFont = New System.Windows.Forms.Button
        mfUnderline = New System.Windows.Forms.CheckBox
        mfStrikeout = New System.Windows.Forms.CheckBox
        Label1 = New System.Windows.Forms.Label
        mfItalic = New System.Windows.Forms.CheckBox
        mfSize = New System.Windows.Forms.ComboBox
        mfBold = New System.Windows.Forms.CheckBox
        Label2 = New System.Windows.Forms.Label
        mfColor = New Infragistics.Win.UltraWinEditors.UltraColorPicker
        Label5 = New System.Windows.Forms.Label
        mfFont = New Infragistics.Win.UltraWinEditors.UltraFontNameEditor
        TabPage3 = New System.Windows.Forms.TabPage
        UGFonts = New Infragistics.Win.UltraWinGrid.UltraGrid
        TabPage2 = New System.Windows.Forms.TabPage
        DataGridView1 = New System.Windows.Forms.DataGridView
        TabPage4 = New System.Windows.Forms.TabPage
        Panel1 = New System.Windows.Forms.Panel
        Panel4 = New System.Windows.Forms.Panel
        tActionNote = New System.Windows.Forms.TextBox
        Panel7 = New System.Windows.Forms.Panel
        ToolStrip3 = New System.Windows.Forms.ToolStrip
        ToolStripButton5 = New System.Windows.Forms.ToolStripButton
        Panel3 = New System.Windows.Forms.Panel
        tActionDes = New System.Windows.Forms.TextBox
        Panel6 = New System.Windows.Forms.Panel
        ToolStrip2 = New System.Windows.Forms.ToolStrip
        tsPasteActionDes = New System.Windows.Forms.ToolStripButton
        Panel2 = New System.Windows.Forms.Panel
        tNote = New System.Windows.Forms.TextBox
        Panel5 = New System.Windows.Forms.Panel
        ToolStrip1 = New System.Windows.Forms.ToolStrip
        StatusStrip1 = New System.Windows.Forms.StatusStrip
        TSProgressBar = New System.Windows.Forms.ToolStripProgressBar
        TSSStat = New System.Windows.Forms.ToolStripStatusLabel
        TSSCount = New System.Windows.Forms.ToolStripStatusLabel
        ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        FontDialog1 = New System.Windows.Forms.FontDialog
        ULTemplateName = New Infragistics.Win.Misc.UltraLabel
        Timer1 = New System.Windows.Forms.Timer(Me.components)
        BackgroundWorker1 = New System.ComponentModel.BackgroundWorker
        Timer2 = New System.Windows.Forms.Timer(Me.components)
        ToolStripButton7 = New System.Windows.Forms.ToolStripButton
        TS.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.UltraExpandableGroupBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraExpandableGroupBox1.SuspendLayout()
        Me.UltraExpandableGroupBoxPanel1.SuspendLayout()
        CType(Me.mfColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mfFont, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        CType(Me.UGFonts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage4.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.ToolStrip3.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStripButton7
        '
        ToolStripButton7.Image = Global.PrivoRio.My.Resources.Resources.PasteHS
        ToolStripButton7.ImageTransparentColor = System.Drawing.Color.Magenta
        ToolStripButton7.Name = "txPasteNote"
        ToolStripButton7.Size = New System.Drawing.Size(140, 22)
        ToolStripButton7.Text = "Paste Note Into Email"
        AddHandler ToolStripButton7.Click, AddressOf Me.txPasteNote_Click
        '
        'TS
        '
        Me.TS.CanOverflow = False
        Me.TS.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.TS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSMerge, Me.TSFirst, Me.TSPrev, Me.TSCounter, Me.TSNext, Me.TSLast, Me.ToolStripSeparator1, Me.TSMergeAndSend, Me.ToolStripSeparator2, Me.ToolStripSplitButton1, Me.ToolStripButton1, Me.ToolStripButton2, Me.ToolStripButton4, Me.ToolStripSeparator3, Me.ToolStripButton3, Me.tsbHelp, Me.ToolStripButton6})
        Me.TS.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.TS.Location = New System.Drawing.Point(0, 20)
        Me.TS.Name = "TS"
        Me.TS.Size = New System.Drawing.Size(460, 25)
        Me.TS.TabIndex = 9
        Me.TS.Text = "ToolStrip1"
        '
        'TSMerge
        '
        Me.TSMerge.CheckOnClick = True
        Me.TSMerge.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TSMerge.Image = Global.PrivoRio.My.Resources.Resources.Merge1
        Me.TSMerge.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSMerge.Name = "TSMerge"
        Me.TSMerge.Size = New System.Drawing.Size(23, 20)
        Me.TSMerge.Text = "ToolStripButton1"
        Me.TSMerge.ToolTipText = "Preview Merge"
        '
        'TSFirst
        '
        Me.TSFirst.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TSFirst.Image = Global.PrivoRio.My.Resources.Resources.DataContainer_MoveFirsHS
        Me.TSFirst.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSFirst.Name = "TSFirst"
        Me.TSFirst.Size = New System.Drawing.Size(23, 20)
        Me.TSFirst.Text = "TSFirst"
        Me.TSFirst.ToolTipText = "First Record"
        '
        'TSPrev
        '
        Me.TSPrev.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TSPrev.Image = Global.PrivoRio.My.Resources.Resources.DataContainer_MovePreviousHS
        Me.TSPrev.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSPrev.Name = "TSPrev"
        Me.TSPrev.Size = New System.Drawing.Size(23, 20)
        Me.TSPrev.ToolTipText = "Previous Record"
        '
        'TSCounter
        '
        Me.TSCounter.AutoSize = False
        Me.TSCounter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.TSCounter.Name = "TSCounter"
        Me.TSCounter.Size = New System.Drawing.Size(50, 22)
        Me.TSCounter.ToolTipText = "Current Record"
        '
        'TSNext
        '
        Me.TSNext.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TSNext.Image = Global.PrivoRio.My.Resources.Resources.DataContainer_MoveNextHS
        Me.TSNext.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSNext.Name = "TSNext"
        Me.TSNext.Size = New System.Drawing.Size(23, 20)
        Me.TSNext.Text = "ToolStripButton4"
        Me.TSNext.ToolTipText = "Next Record"
        '
        'TSLast
        '
        Me.TSLast.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TSLast.Image = Global.PrivoRio.My.Resources.Resources.DataContainer_MoveLastHS
        Me.TSLast.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSLast.Name = "TSLast"
        Me.TSLast.Size = New System.Drawing.Size(23, 20)
        Me.TSLast.Text = "ToolStripButton5"
        Me.TSLast.ToolTipText = "Last Record"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 23)
        '
        'TSMergeAndSend
        '
        Me.TSMergeAndSend.CheckOnClick = True
        Me.TSMergeAndSend.Image = Global.PrivoRio.My.Resources.Resources.RoutingSlipHS
        Me.TSMergeAndSend.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSMergeAndSend.Name = "TSMergeAndSend"
        Me.TSMergeAndSend.Size = New System.Drawing.Size(115, 20)
        Me.TSMergeAndSend.Text = "Merge And Send"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 23)
        '
        'ToolStripSplitButton1
        '
        Me.ToolStripSplitButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripSplitButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveToolStripMenuItem, Me.SaveAsToolStripMenuItem})
        Me.ToolStripSplitButton1.Image = Global.PrivoRio.My.Resources.Resources.saveHS
        Me.ToolStripSplitButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripSplitButton1.Name = "ToolStripSplitButton1"
        Me.ToolStripSplitButton1.Size = New System.Drawing.Size(32, 20)
        Me.ToolStripSplitButton1.Text = "ToolStripSplitButton1"
        Me.ToolStripSplitButton1.ToolTipText = "Save this template"
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Image = Global.PrivoRio.My.Resources.Resources.saveHS
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.SaveToolStripMenuItem.Text = "Save"
        '
        'SaveAsToolStripMenuItem
        '
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        Me.SaveAsToolStripMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.SaveAsToolStripMenuItem.Text = "Save As"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = Global.PrivoRio.My.Resources.Resources.NewDocumentHS
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripButton1.Text = "ToolStripButton1"
        Me.ToolStripButton1.ToolTipText = "Create New Template"
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.Image = Global.PrivoRio.My.Resources.Resources.OpenSelectedItemHS
        Me.ToolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripButton2.Text = "ToolStripButton2"
        Me.ToolStripButton2.ToolTipText = "Open An Existing Template"
        '
        'ToolStripButton4
        '
        Me.ToolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton4.Image = Global.PrivoRio.My.Resources.Resources.delete_16x
        Me.ToolStripButton4.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton4.Name = "ToolStripButton4"
        Me.ToolStripButton4.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripButton4.Text = "ToolStripButton4"
        Me.ToolStripButton4.ToolTipText = "Delete This Template"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 23)
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton3.Image = Global.PrivoRio.My.Resources.Resources.Flag_redHS
        Me.ToolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton3.Name = "ToolStripButton3"
        Me.ToolStripButton3.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripButton3.Text = "ToolStripButton3"
        Me.ToolStripButton3.ToolTipText = "Change The Email Format To HTML Then Click Here To Enable Merge Fields"
        '
        'tsbHelp
        '
        Me.tsbHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.VideosToolStripMenuItem, Me.KnowledgeBaseToolStripMenuItem, Me.OnLineHepToolStripMenuItem, Me.CopyEmailBodyToolStripMenuItem, Me.tsReplaceSig})
        Me.tsbHelp.Image = Global.PrivoRio.My.Resources.Resources.Help
        Me.tsbHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHelp.Name = "tsbHelp"
        Me.tsbHelp.Size = New System.Drawing.Size(29, 20)
        Me.tsbHelp.Text = "Help"
        Me.tsbHelp.ToolTipText = "About"
        '
        'VideosToolStripMenuItem
        '
        Me.VideosToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GlobalEmailWizardToolStripMenuItem, Me.ToolStripSeparator5, Me.MoreToolStripMenuItem1})
        Me.VideosToolStripMenuItem.Name = "VideosToolStripMenuItem"
        Me.VideosToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.VideosToolStripMenuItem.Text = "Training Videos"
        '
        'GlobalEmailWizardToolStripMenuItem
        '
        Me.GlobalEmailWizardToolStripMenuItem.Name = "GlobalEmailWizardToolStripMenuItem"
        Me.GlobalEmailWizardToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.GlobalEmailWizardToolStripMenuItem.Text = "Global Email Wizard"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(176, 6)
        '
        'MoreToolStripMenuItem1
        '
        Me.MoreToolStripMenuItem1.Name = "MoreToolStripMenuItem1"
        Me.MoreToolStripMenuItem1.Size = New System.Drawing.Size(179, 22)
        Me.MoreToolStripMenuItem1.Text = "More"
        '
        'KnowledgeBaseToolStripMenuItem
        '
        Me.KnowledgeBaseToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EmailHandlingToolStripMenuItem, Me.EmailToolbarToolStripMenuItem, Me.ToolStripSeparator6, Me.MoreToolStripMenuItem})
        Me.KnowledgeBaseToolStripMenuItem.Name = "KnowledgeBaseToolStripMenuItem"
        Me.KnowledgeBaseToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.KnowledgeBaseToolStripMenuItem.Text = "Knowledge Base"
        '
        'EmailHandlingToolStripMenuItem
        '
        Me.EmailHandlingToolStripMenuItem.Name = "EmailHandlingToolStripMenuItem"
        Me.EmailHandlingToolStripMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.EmailHandlingToolStripMenuItem.Text = "Email Handling"
        '
        'EmailToolbarToolStripMenuItem
        '
        Me.EmailToolbarToolStripMenuItem.Name = "EmailToolbarToolStripMenuItem"
        Me.EmailToolbarToolStripMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.EmailToolbarToolStripMenuItem.Text = "Email Toolbar"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(152, 6)
        '
        'MoreToolStripMenuItem
        '
        Me.MoreToolStripMenuItem.Name = "MoreToolStripMenuItem"
        Me.MoreToolStripMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.MoreToolStripMenuItem.Text = "More"
        '
        'OnLineHepToolStripMenuItem
        '
        Me.OnLineHepToolStripMenuItem.Name = "OnLineHepToolStripMenuItem"
        Me.OnLineHepToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.OnLineHepToolStripMenuItem.Text = "Online Help"
        '
        'CopyEmailBodyToolStripMenuItem
        '
        Me.CopyEmailBodyToolStripMenuItem.Name = "CopyEmailBodyToolStripMenuItem"
        Me.CopyEmailBodyToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.CopyEmailBodyToolStripMenuItem.Text = "Copy Email Body"
        '
        'tsReplaceSig
        '
        Me.tsReplaceSig.Name = "tsReplaceSig"
        Me.tsReplaceSig.Size = New System.Drawing.Size(170, 22)
        Me.tsReplaceSig.Text = "Remove Signature"
        Me.tsReplaceSig.Visible = False
        '
        'ToolStripButton6
        '
        Me.ToolStripButton6.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton6.Image = CType(resources.GetObject("ToolStripButton6.Image"), System.Drawing.Image)
        Me.ToolStripButton6.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton6.Name = "ToolStripButton6"
        Me.ToolStripButton6.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripButton6.Text = "ToolStripButton6"
        Me.ToolStripButton6.Visible = False
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 45)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(460, 569)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.ListBox1)
        Me.TabPage1.Controls.Add(Me.UltraExpandableGroupBox1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(452, 543)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Merge Fields"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'ListBox1
        '
        Me.ListBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.Location = New System.Drawing.Point(3, 118)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(446, 422)
        Me.ListBox1.TabIndex = 0
        '
        'UltraExpandableGroupBox1
        '
        Me.UltraExpandableGroupBox1.Controls.Add(Me.UltraExpandableGroupBoxPanel1)
        Me.UltraExpandableGroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.UltraExpandableGroupBox1.ExpandedSize = New System.Drawing.Size(386, 67)
        Me.UltraExpandableGroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.UltraExpandableGroupBox1.Name = "UltraExpandableGroupBox1"
        Me.UltraExpandableGroupBox1.Size = New System.Drawing.Size(446, 115)
        Me.UltraExpandableGroupBox1.TabIndex = 2
        Me.UltraExpandableGroupBox1.Text = "Merge Field Font Settings"
        '
        'UltraExpandableGroupBoxPanel1
        '
        Me.UltraExpandableGroupBoxPanel1.Controls.Add(Me.cmdFont)
        Me.UltraExpandableGroupBoxPanel1.Controls.Add(Me.mfUnderline)
        Me.UltraExpandableGroupBoxPanel1.Controls.Add(Me.mfStrikeout)
        Me.UltraExpandableGroupBoxPanel1.Controls.Add(Me.Label1)
        Me.UltraExpandableGroupBoxPanel1.Controls.Add(Me.mfItalic)
        Me.UltraExpandableGroupBoxPanel1.Controls.Add(Me.mfSize)
        Me.UltraExpandableGroupBoxPanel1.Controls.Add(Me.mfBold)
        Me.UltraExpandableGroupBoxPanel1.Controls.Add(Me.Label2)
        Me.UltraExpandableGroupBoxPanel1.Controls.Add(Me.mfColor)
        Me.UltraExpandableGroupBoxPanel1.Controls.Add(Me.Label5)
        Me.UltraExpandableGroupBoxPanel1.Controls.Add(Me.mfFont)
        Me.UltraExpandableGroupBoxPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraExpandableGroupBoxPanel1.Location = New System.Drawing.Point(3, 19)
        Me.UltraExpandableGroupBoxPanel1.Name = "UltraExpandableGroupBoxPanel1"
        Me.UltraExpandableGroupBoxPanel1.Size = New System.Drawing.Size(440, 93)
        Me.UltraExpandableGroupBoxPanel1.TabIndex = 0
        '
        'cmdFont
        '
        Me.cmdFont.Image = CType(resources.GetObject("cmdFont.Image"), System.Drawing.Image)
        Me.cmdFont.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdFont.Location = New System.Drawing.Point(206, 3)
        Me.cmdFont.Name = "cmdFont"
        Me.cmdFont.Size = New System.Drawing.Size(85, 23)
        Me.cmdFont.TabIndex = 21
        Me.cmdFont.Text = "Font Dialog"
        Me.cmdFont.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdFont.UseVisualStyleBackColor = True
        '
        'mfUnderline
        '
        Me.mfUnderline.AutoSize = True
        Me.mfUnderline.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.mfUnderline.Location = New System.Drawing.Point(282, 59)
        Me.mfUnderline.Name = "mfUnderline"
        Me.mfUnderline.Size = New System.Drawing.Size(71, 17)
        Me.mfUnderline.TabIndex = 20
        Me.mfUnderline.Text = "Underline"
        Me.mfUnderline.UseVisualStyleBackColor = True
        '
        'mfStrikeout
        '
        Me.mfStrikeout.AutoSize = True
        Me.mfStrikeout.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Strikeout, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mfStrikeout.Location = New System.Drawing.Point(282, 33)
        Me.mfStrikeout.Name = "mfStrikeout"
        Me.mfStrikeout.Size = New System.Drawing.Size(68, 17)
        Me.mfStrikeout.TabIndex = 15
        Me.mfStrikeout.Text = "Strikeout"
        Me.mfStrikeout.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 61)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(30, 13)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "Size:"
        '
        'mfItalic
        '
        Me.mfItalic.AutoSize = True
        Me.mfItalic.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mfItalic.Location = New System.Drawing.Point(209, 59)
        Me.mfItalic.Name = "mfItalic"
        Me.mfItalic.Size = New System.Drawing.Size(48, 17)
        Me.mfItalic.TabIndex = 14
        Me.mfItalic.Text = "Italic"
        Me.mfItalic.UseVisualStyleBackColor = True
        '
        'mfSize
        '
        Me.mfSize.FormattingEnabled = True
        Me.mfSize.Items.AddRange(New Object() {"8", "10", "12", "14", "18", "24", "36"})
        Me.mfSize.Location = New System.Drawing.Point(48, 57)
        Me.mfSize.Name = "mfSize"
        Me.mfSize.Size = New System.Drawing.Size(48, 21)
        Me.mfSize.TabIndex = 12
        '
        'mfBold
        '
        Me.mfBold.AutoSize = True
        Me.mfBold.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mfBold.Location = New System.Drawing.Point(209, 33)
        Me.mfBold.Name = "mfBold"
        Me.mfBold.Size = New System.Drawing.Size(51, 17)
        Me.mfBold.TabIndex = 13
        Me.mfBold.Text = "Bold"
        Me.mfBold.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(11, 35)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(34, 13)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "Color:"
        '
        'mfColor
        '
        Me.mfColor.Location = New System.Drawing.Point(48, 31)
        Me.mfColor.Name = "mfColor"
        Me.mfColor.Size = New System.Drawing.Size(144, 21)
        Me.mfColor.TabIndex = 10
        Me.mfColor.Text = "Control"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(11, 8)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(31, 13)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "Font:"
        '
        'mfFont
        '
        Me.mfFont.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        Me.mfFont.HideSelection = False
        Me.mfFont.LimitToList = True
        Me.mfFont.Location = New System.Drawing.Point(48, 4)
        Me.mfFont.Name = "mfFont"
        Me.mfFont.Size = New System.Drawing.Size(144, 21)
        Me.mfFont.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending
        Me.mfFont.TabIndex = 11
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.UGFonts)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(452, 543)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Merge Field Fonts"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'UGFonts
        '
        Appearance14.BackColor = System.Drawing.SystemColors.Window
        Appearance14.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.UGFonts.DisplayLayout.Appearance = Appearance14
        Me.UGFonts.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.UGFonts.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Appearance9.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance9.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance9.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance9.BorderColor = System.Drawing.SystemColors.Window
        Me.UGFonts.DisplayLayout.GroupByBox.Appearance = Appearance9
        Appearance11.ForeColor = System.Drawing.SystemColors.GrayText
        Me.UGFonts.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance11
        Me.UGFonts.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.UGFonts.DisplayLayout.GroupByBox.Hidden = True
        Appearance22.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance22.BackColor2 = System.Drawing.SystemColors.Control
        Appearance22.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance22.ForeColor = System.Drawing.SystemColors.GrayText
        Me.UGFonts.DisplayLayout.GroupByBox.PromptAppearance = Appearance22
        Me.UGFonts.DisplayLayout.MaxColScrollRegions = 1
        Me.UGFonts.DisplayLayout.MaxRowScrollRegions = 1
        Appearance12.BackColor = System.Drawing.SystemColors.Window
        Appearance12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.UGFonts.DisplayLayout.Override.ActiveCellAppearance = Appearance12
        Appearance6.BackColor = System.Drawing.SystemColors.Highlight
        Appearance6.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.UGFonts.DisplayLayout.Override.ActiveRowAppearance = Appearance6
        Me.UGFonts.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
        Me.UGFonts.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[True]
        Me.UGFonts.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.UGFonts.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        Appearance2.BackColor = System.Drawing.SystemColors.Window
        Me.UGFonts.DisplayLayout.Override.CardAreaAppearance = Appearance2
        Appearance3.BorderColor = System.Drawing.Color.Silver
        Appearance3.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.UGFonts.DisplayLayout.Override.CellAppearance = Appearance3
        Me.UGFonts.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        Me.UGFonts.DisplayLayout.Override.CellPadding = 0
        Appearance7.BackColor = System.Drawing.SystemColors.Control
        Appearance7.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance7.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance7.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance7.BorderColor = System.Drawing.SystemColors.Window
        Me.UGFonts.DisplayLayout.Override.GroupByRowAppearance = Appearance7
        Appearance1.TextHAlignAsString = "Left"
        Me.UGFonts.DisplayLayout.Override.HeaderAppearance = Appearance1
        Me.UGFonts.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Me.UGFonts.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Appearance5.BackColor = System.Drawing.SystemColors.Window
        Appearance5.BorderColor = System.Drawing.Color.Silver
        Me.UGFonts.DisplayLayout.Override.RowAppearance = Appearance5
        Me.UGFonts.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[True]
        Appearance4.BackColor = System.Drawing.SystemColors.ControlLight
        Me.UGFonts.DisplayLayout.Override.TemplateAddRowAppearance = Appearance4
        Me.UGFonts.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.UGFonts.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.UGFonts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UGFonts.Location = New System.Drawing.Point(3, 3)
        Me.UGFonts.Name = "UGFonts"
        Me.UGFonts.Size = New System.Drawing.Size(446, 537)
        Me.UGFonts.TabIndex = 1
        Me.UGFonts.Text = "UltraGrid1"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.DataGridView1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(452, 543)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Recipients"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToOrderColumns = True
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView1.Location = New System.Drawing.Point(3, 3)
        Me.DataGridView1.MultiSelect = False
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.Size = New System.Drawing.Size(446, 537)
        Me.DataGridView1.TabIndex = 0
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.Panel1)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(452, 543)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Action Items"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.AutoScroll = True
        Me.Panel1.Controls.Add(Me.Panel4)
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(10)
        Me.Panel1.Size = New System.Drawing.Size(446, 537)
        Me.Panel1.TabIndex = 0
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.tActionNote)
        Me.Panel4.Controls.Add(Me.Panel7)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(10, 350)
        Me.Panel4.MinimumSize = New System.Drawing.Size(0, 170)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(426, 170)
        Me.Panel4.TabIndex = 2
        '
        'tActionNote
        '
        Me.tActionNote.BackColor = System.Drawing.Color.White
        Me.tActionNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tActionNote.Location = New System.Drawing.Point(0, 25)
        Me.tActionNote.Multiline = True
        Me.tActionNote.Name = "tActionNote"
        Me.tActionNote.ReadOnly = True
        Me.tActionNote.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tActionNote.Size = New System.Drawing.Size(426, 145)
        Me.tActionNote.TabIndex = 5
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.ToolStrip3)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel7.Location = New System.Drawing.Point(0, 0)
        Me.Panel7.MinimumSize = New System.Drawing.Size(0, 25)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Padding = New System.Windows.Forms.Padding(1)
        Me.Panel7.Size = New System.Drawing.Size(426, 25)
        Me.Panel7.TabIndex = 7
        '
        'ToolStrip3
        '
        Me.ToolStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton5})
        Me.ToolStrip3.Location = New System.Drawing.Point(1, 1)
        Me.ToolStrip3.Name = "ToolStrip3"
        Me.ToolStrip3.Size = New System.Drawing.Size(424, 25)
        Me.ToolStrip3.TabIndex = 0
        Me.ToolStrip3.Text = "ToolStrip3"
        '
        'ToolStripButton5
        '
        Me.ToolStripButton5.Image = Global.PrivoRio.My.Resources.Resources.PasteHS
        Me.ToolStripButton5.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton5.Name = "ToolStripButton5"
        Me.ToolStripButton5.Size = New System.Drawing.Size(234, 22)
        Me.ToolStripButton5.Text = "Paste Follow Up Action Note Into Email"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.tActionDes)
        Me.Panel3.Controls.Add(Me.Panel6)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(10, 180)
        Me.Panel3.MinimumSize = New System.Drawing.Size(0, 170)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Padding = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.Panel3.Size = New System.Drawing.Size(426, 170)
        Me.Panel3.TabIndex = 1
        '
        'tActionDes
        '
        Me.tActionDes.BackColor = System.Drawing.Color.White
        Me.tActionDes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tActionDes.Location = New System.Drawing.Point(0, 25)
        Me.tActionDes.Multiline = True
        Me.tActionDes.Name = "tActionDes"
        Me.tActionDes.ReadOnly = True
        Me.tActionDes.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tActionDes.Size = New System.Drawing.Size(426, 135)
        Me.tActionDes.TabIndex = 5
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.ToolStrip2)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel6.Location = New System.Drawing.Point(0, 0)
        Me.Panel6.MinimumSize = New System.Drawing.Size(0, 25)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Padding = New System.Windows.Forms.Padding(1)
        Me.Panel6.Size = New System.Drawing.Size(426, 25)
        Me.Panel6.TabIndex = 7
        '
        'ToolStrip2
        '
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsPasteActionDes})
        Me.ToolStrip2.Location = New System.Drawing.Point(1, 1)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(424, 25)
        Me.ToolStrip2.TabIndex = 6
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'tsPasteActionDes
        '
        Me.tsPasteActionDes.Image = Global.PrivoRio.My.Resources.Resources.PasteHS
        Me.tsPasteActionDes.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsPasteActionDes.Name = "tsPasteActionDes"
        Me.tsPasteActionDes.Size = New System.Drawing.Size(212, 22)
        Me.tsPasteActionDes.Text = "Paste Action Description Into Email"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.tNote)
        Me.Panel2.Controls.Add(Me.Panel5)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(10, 10)
        Me.Panel2.MinimumSize = New System.Drawing.Size(0, 170)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.Panel2.Size = New System.Drawing.Size(426, 170)
        Me.Panel2.TabIndex = 0
        '
        'tNote
        '
        Me.tNote.BackColor = System.Drawing.Color.White
        Me.tNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tNote.Location = New System.Drawing.Point(0, 25)
        Me.tNote.Multiline = True
        Me.tNote.Name = "tNote"
        Me.tNote.ReadOnly = True
        Me.tNote.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tNote.Size = New System.Drawing.Size(426, 135)
        Me.tNote.TabIndex = 5
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.Color.Transparent
        Me.Panel5.Controls.Add(Me.ToolStrip1)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel5.Location = New System.Drawing.Point(0, 0)
        Me.Panel5.MinimumSize = New System.Drawing.Size(0, 25)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Padding = New System.Windows.Forms.Padding(1)
        Me.Panel5.Size = New System.Drawing.Size(426, 25)
        Me.Panel5.TabIndex = 6
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {ToolStripButton7})
        Me.ToolStrip1.Location = New System.Drawing.Point(1, 1)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(424, 25)
        Me.ToolStrip1.TabIndex = 6
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSProgressBar, Me.TSSStat, Me.TSSCount})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 614)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(460, 22)
        Me.StatusStrip1.TabIndex = 10
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'TSProgressBar
        '
        Me.TSProgressBar.Name = "TSProgressBar"
        Me.TSProgressBar.Size = New System.Drawing.Size(100, 16)
        '
        'TSSStat
        '
        Me.TSSStat.Name = "TSSStat"
        Me.TSSStat.Size = New System.Drawing.Size(0, 17)
        '
        'TSSCount
        '
        Me.TSSCount.Name = "TSSCount"
        Me.TSSCount.Size = New System.Drawing.Size(0, 17)
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Fuchsia
        Me.ImageList1.Images.SetKeyName(0, "Bold.bmp")
        Me.ImageList1.Images.SetKeyName(1, "Italic.bmp")
        '
        'ULTemplateName
        '
        Appearance13.BackColor = System.Drawing.Color.WhiteSmoke
        Appearance13.BackColor2 = System.Drawing.Color.CornflowerBlue
        Appearance13.BackGradientStyle = Infragistics.Win.GradientStyle.BackwardDiagonal
        Appearance13.BackHatchStyle = Infragistics.Win.BackHatchStyle.None
        Appearance13.ForeColor = System.Drawing.Color.White
        Appearance13.TextVAlignAsString = "Middle"
        Me.ULTemplateName.Appearance = Appearance13
        Me.ULTemplateName.Dock = System.Windows.Forms.DockStyle.Top
        Me.ULTemplateName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ULTemplateName.ImageTransparentColor = System.Drawing.Color.Empty
        Me.ULTemplateName.Location = New System.Drawing.Point(0, 0)
        Me.ULTemplateName.Name = "ULTemplateName"
        Me.ULTemplateName.Size = New System.Drawing.Size(460, 20)
        Me.ULTemplateName.TabIndex = 11
        Me.ULTemplateName.Text = "(New) - Email Template"
        '
        'JXMail
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(460, 636)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.TS)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.ULTemplateName)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "JXMail"
        Me.Text = "Ixrenia Email Editor Tools"
        Me.TopMost = True
        Me.TS.ResumeLayout(False)
        Me.TS.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        CType(Me.UltraExpandableGroupBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraExpandableGroupBox1.ResumeLayout(False)
        Me.UltraExpandableGroupBoxPanel1.ResumeLayout(False)
        Me.UltraExpandableGroupBoxPanel1.PerformLayout()
        CType(Me.mfColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mfFont, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        CType(Me.UGFonts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage4.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.ToolStrip3.ResumeLayout(False)
        Me.ToolStrip3.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
