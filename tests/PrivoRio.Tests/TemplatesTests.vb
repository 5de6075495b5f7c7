Imports System.Windows.Forms
Imports AddinExpress.OL
Imports PrivoRio
Imports Olk = Microsoft.Office.Interop.Outlook

' Templates and merge: a template the CRM drops into the watched folder opens in a
' mail inspector with the JXMail form, whose buttons the tests click. The test plays the host's part
' of showing the inspector's forms (ADXOlFormsManager.ShowForms into a window of its own).
<Collection("CrmDatabase")>
Public Class TemplatesTests
    Private ReadOnly Db As CrmDatabaseFixture

    Public Sub New(db As CrmDatabaseFixture)
        Me.Db = db
        AddinFixture.ClearWatchedFolder()
        Db.Sql("delete from tblClients; delete from tblOutlookEmailTemplates; delete from tblOutlookEmailTemplateMergeFields")
        Db.Sql("insert into tblClients (ClientID, EmpID, FirstName, LastName, Email1Address) values (1, 1, 'Ann', 'Smith', 'ann@smith.example')")
        Db.Sql("insert into tblClients (ClientID, EmpID, FirstName, LastName, Email1Address) values (2, 1, 'Bob', 'Jones', 'bob@jones.example')")
    End Sub

    ''' <summary>Starts the add-in with its configuration, then has the CRM open saved template id
    ''' (an HTML mail saved as id.oft) for the given recipients (ID, To), and shows the inspector's forms.</summary>
    Private Function OpenTemplate(f As AddinFixture, id As Long, ParamArray recipients As String()) As JXMail
        f.Start()
        ' The settings are Shared: cleared, so that the wait below sees this start's Configuration.xml
        ' handled before the template is dropped.
        AddinModule.s_ConnectionString = ""
        AddinFixture.WriteConfiguration("ConnectionString", Db.ConnectionString, "EmpID", "1", "EmailHandling", "OFF",
                                        "SupportID", "77", "IPCChannelName", "privorio-tpl-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Assert.True(f.PumpUntil(Function() AddinModule.s_ConnectionString = Db.ConnectionString), "Configuration.xml was not loaded")
        WriteRecipients(recipients)
        Dim oft = Path.Combine(Path.GetTempPath(), "privorio-tpl-" & Guid.NewGuid().ToString("N"), id & ".oft")
        Directory.CreateDirectory(Path.GetDirectoryName(oft))
        Dim saved = CType(f.App.CreateItem(Olk.OlItemType.olMailItem), Olk.MailItem)
        saved.BodyFormat = Olk.OlBodyFormat.olFormatHTML
        saved.Subject = "Saved template"
        saved.HTMLBody = "<html><body><p>Dear </p></body></html>"
        saved.SaveAs(oft, Olk.OlSaveAsType.olTemplate)
        CrmProgram.Program.Drop(AddinFixture.WatchedFolder, oft, New List(Of KeyValuePair(Of String, String)))
        Assert.True(f.PumpUntil(Function() f.App.Inspectors.Count > 0), "the template did not open")
        Return ShowForm(f)
    End Function

    Private Sub WriteRecipients(recipients As String())
        Dim ds As New DataSet
        Dim dt = ds.Tables.Add("Recipients")
        For Each c In {"ID", "To", "CC", "BCC", "ClientName", "ClientActionID"}
            dt.Columns.Add(c)
        Next
        ' Only the first recipient has (empty) Cc and Bcc; the others have none, as CRM rows often do.
        For i As Integer = 0 To recipients.Length - 2 Step 2
            Dim copy As String = If(i = 0, "", Nothing)
            dt.Rows.Add(recipients(i), recipients(i + 1), copy, copy, "Client " & recipients(i), CStr(10 + CInt(recipients(i))))
        Next
        Dim info = ds.Tables.Add("Info")
        info.Columns.Add("Note") : info.Columns.Add("ActionDes") : info.Columns.Add("ActionNote")
        info.Rows.Add("the note", "the description", "the action note")
        ds.WriteXml(Path.Combine(AddinFixture.WatchedFolder, "Recipients.xml"))
    End Sub

    Private Function ShowForm(f As AddinFixture) As JXMail
        Dim insp = f.App.Inspectors.Last()
        Dim window As New Form With {.Width = 900, .Height = 700}
        Dim area As New Panel With {.Dock = DockStyle.Fill}
        window.Controls.Add(area)
        window.Show()
        For Each manager In f.Addin.GetContainer().Components.OfType(Of ADXOlFormsManager)()
            manager.ShowForms(insp, True, Olk.OlItemType.olMailItem, area, area)
        Next
        Dim jx = area.Controls.OfType(Of JXMail)().FirstOrDefault()
        Assert.NotNull(jx)
        Return jx
    End Function

    Private Shared Sub DoubleClick(c As Control)
        GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    Private Shared Sub InsertField(jx As JXMail, name As String)
        jx.ListBox1.SelectedItem = name
        DoubleClick(jx.ListBox1)
    End Sub

    <Fact>
    Public Sub TemplateFromTheCrmOpensWithItsMergeFieldsAndRecipients()
        Using f As New AddinFixture
            Db.Sql("insert into tblOutlookEmailTemplates (TemplateID, Category, SavedAs, Template) values (7, 'Letters', 'Welcome', x'00')")
            Dim jx = OpenTemplate(f, 7, "1", "ann@smith.example", "2", "bob@jones.example")
            Assert.Contains("First Name", jx.ListBox1.Items.Cast(Of String))
            Assert.Equal(2, jx.DataGridView1.RowCount)
            Assert.Equal("the note", jx.tNote.Text)
            Assert.Equal("the action note", jx.tActionNote.Text)
            Assert.Equal("Welcome - Email Template", jx.ULTemplateName.Text)
            Assert.False(File.Exists(Path.Combine(AddinFixture.WatchedFolder, "Recipients.xml")))
        End Using
    End Sub

    <Fact>
    Public Sub InsertedFieldIsPreviewedRecordByRecord()
        Using f As New AddinFixture
            Dim jx = OpenTemplate(f, 7, "1", "ann@smith.example", "2", "bob@jones.example")
            Dim mail = jx.ThisItem
            InsertField(jx, "First Name")
            Assert.Contains("[[First Name]]", mail.HTMLBody)
            jx.TSMerge.PerformClick()
            Assert.Contains("Ann", mail.HTMLBody)
            Assert.Equal("ann@smith.example", mail.To)
            jx.TSNext.PerformClick()
            Assert.Contains("Bob", mail.HTMLBody)
            Assert.Equal("2 of 2", jx.TSCounter.Text)
            jx.TSMerge.PerformClick()
            Assert.Contains("[[First Name]]", mail.HTMLBody)
        End Using
    End Sub

    <Fact>
    Public Sub APlainTextPreviewTurnedOffGivesTheTemplateBack()
        Using f As New AddinFixture
            Dim jx = OpenTemplate(f, 7, "1", "ann@smith.example", "2", "bob@jones.example")
            Dim mail = jx.ThisItem
            InsertField(jx, "First Name")
            mail.BodyFormat = Olk.OlBodyFormat.olFormatPlain
            mail.Body = "Dear [[First Name]]"
            ' The next field asked for finds the mail in plain text, as the box then says.
            Dim texts = f.AnswerMessageBoxes(DialogResult.OK)
            InsertField(jx, "City")
            Assert.Contains(texts, Function(t) t.Contains("Plain Text"))
            jx.TSMerge.PerformClick()
            Assert.Contains("Dear Ann", mail.Body)
            jx.TSMerge.PerformClick()
            Assert.Contains("Dear [[First Name]]", mail.Body)
        End Using
    End Sub

    ''' <summary>Merge and Send to the two recipients.</summary>
    Private Sub MergeAndSend(f As AddinFixture, jx As JXMail)
        jx.TSMergeAndSend.PerformClick()
        Assert.True(f.PumpUntil(Function() f.Folder(Olk.OlDefaultFolders.olFolderSentMail).Items.Count = 2), "the merged mails were not sent")
    End Sub

    <Fact>
    Public Sub MergeAndSendSendsOneMergedMailPerRecipientAndDeletesTheDraft()
        Using f As New AddinFixture
            Dim jx = OpenTemplate(f, 7, "1", "ann@smith.example", "2", "bob@jones.example")
            Dim draftID = jx.ThisItem.EntryID
            InsertField(jx, "First Name")
            MergeAndSend(f, jx)
            Dim sent = f.Folder(Olk.OlDefaultFolders.olFolderSentMail).Items.Cast(Of Olk.MailItem).OrderBy(Function(m) m.To).ToList()
            Assert.Equal("ann@smith.example", sent(0).To)
            Assert.Contains("Ann", sent(0).HTMLBody)
            Assert.Contains("(JX77ID: [11])", sent(0).HTMLBody)
            Assert.Contains("Bob", sent(1).HTMLBody)
            Assert.Contains("(JX77ID: [12])", sent(1).HTMLBody)
            Assert.DoesNotContain("[[First Name]]", sent(1).HTMLBody)
            Assert.True(f.PumpUntil(Function() f.Folder(Olk.OlDefaultFolders.olFolderDrafts).Items.Cast(Of Olk.MailItem).All(Function(m) m.EntryID <> draftID)), "the draft was not deleted")
        End Using
    End Sub

    <Fact>
    Public Sub TemplateSavedAsAndOpenedAgainComesBack()
        Using f As New AddinFixture
            Dim jx = OpenTemplate(f, 7, "1", "ann@smith.example")
            jx.ThisItem.Subject = "Welcome letter"
            Dim texts = f.AnswerMessageBoxes(DialogResult.OK)
            InsertField(jx, "Last Name")
            Dim dialog = AnswerSaveAs("Letters", "Welcome")
            jx.SaveAsToolStripMenuItem.PerformClick()
            dialog.Dispose()
            Dim row = Db.Sql("select TemplateID, Category, SavedAs from tblOutlookEmailTemplates")
            Assert.Equal(1, row.Rows.Count)
            Assert.Equal("Letters", row.Rows(0)("Category"))
            Assert.Equal("Welcome - Email Template", jx.ULTemplateName.Text)
            Dim id = CLng(row.Rows(0)("TemplateID"))
            ' The font row of the inserted field is stored with the template.
            Assert.Equal(1, Db.Sql("select MFID from tblOutlookEmailTemplateMergeFields where TemplateID = @T", "@T", id).Rows.Count)

            ' New (not saving again), then Open: the template picked in the Open dialog comes back.
            jx.ToolStripButton1.PerformClick()
            Assert.Equal("(New) - Email Template", jx.ULTemplateName.Text)
            Dim openDialog = AnswerSaveDialog(Sub(sv)
                                                  sv.LVCategoryItems.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(1).Text = CStr(id)).Selected = True
                                                  sv.cmdSave.PerformClick()
                                              End Sub)
            jx.ToolStripButton2.PerformClick()
            openDialog.Dispose()
            ' The template comes back from the database as <id>.oft in the watched folder, for the
            ' add-in to open, and this inspector is closed.
            Dim oft = Path.Combine(AddinFixture.WatchedFolder, id & ".oft")
            Assert.True(f.PumpUntil(Function() File.Exists(oft) AndAlso f.App.Inspectors.All(Function(i) i.CurrentItem IsNot jx.ThisItem)), "the saved template was not opened")
            Assert.True(f.PumpUntil(Function() f.App.Inspectors.Any(Function(i) CType(i.CurrentItem, Olk.MailItem).Subject = "Welcome letter")), "the add-in did not open it: " & String.Join(" | ", texts))
            Dim back = CType(f.App.CreateItemFromTemplate(oft), Olk.MailItem)
            Assert.Equal("Welcome letter", back.Subject)
            Assert.Contains("[[Last Name]]", back.HTMLBody)
        End Using
    End Sub

    ' Save As in the Save dialog: a new category and name.
    Private Function AnswerSaveAs(category As String, name As String) As Timer
        Return AnswerSaveDialog(Sub(sv)
                                    sv.cmdNew.PerformClick()
                                    sv.cboCategory.Text = category
                                    sv.txtName.Text = name
                                    sv.cmdSave.PerformClick()
                                End Sub)
    End Function

    ''' <summary>Acts on the Save/Open dialog once it shows (it is modal, so a timer does it).</summary>
    Private Function AnswerSaveDialog(act As Action(Of Save)) As Timer
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim sv = Application.OpenForms.OfType(Of Save)().FirstOrDefault(Function(x) x.Visible)
                               If sv Is Nothing Then Return
                               t.Stop()
                               act(sv)
                           End Sub
        t.Start()
        Return t
    End Function

    <Fact>
    Public Sub MassMailFollowUpCountsWhatWasSent()
        Using f As New AddinFixture
            Dim jx = OpenTemplate(f, 7, "1", "ann@smith.example", "2", "bob@jones.example")
            jx.ThisItem.Subject = "Spring news"
            Dim texts = f.AnswerMessageBoxes(DialogResult.OK)
            InsertField(jx, "First Name")
            MergeAndSend(f, jx)
            ' The send form closes and arms the follow-up timer; message 13 then counts the mail. One
            ' of them still waits in the Outbox at the first check, which then checks again later.
            Assert.True(f.PumpUntil(Function() f.Addin.TimerGlobalEmail.Enabled), "the follow-up was not armed")
            Dim waiting = CType(f.App.CreateItem(Olk.OlItemType.olMailItem), Olk.MailItem)
            waiting.Subject = "Spring news"
            waiting.Save()
            waiting = CType(waiting.Move(f.Folder(Olk.OlDefaultFolders.olFolderOutbox)), Olk.MailItem)
            f.Addin.TimerGlobalEmail.Interval = 50
            Assert.True(f.PumpUntil(Function() f.Messages.Contains(ConstantsIPC.WmSendCheckGlobalEmail) AndAlso f.Addin.TimerGlobalEmail.Interval = 10000), "the follow-up was not armed again")
            waiting.Delete()
            f.Addin.TimerGlobalEmail.Interval = 50
            Assert.True(f.PumpUntil(Function() texts.Count > 0), "the sent mail was not counted")
            Assert.Contains(texts, Function(t) t.Contains("sent all 2"))
        End Using
    End Sub

    ' Rules the jobs rest on.

    <Fact>
    Public Sub PreviewIsRefusedWhileTheBodyHasSpellingMarks()
        Using f As New AddinFixture
            Dim jx = OpenTemplate(f, 7, "1", "ann@smith.example", "2", "bob@jones.example")
            InsertField(jx, "First Name")
            Dim mail = jx.ThisItem
            mail.HTMLBody = mail.HTMLBody.Replace("[[First Name]]", "<span class=SpellE>[[First Name]]</span>")
            Dim texts = f.AnswerMessageBoxes(DialogResult.OK)
            jx.TSMerge.PerformClick()
            Assert.Contains(texts, Function(t) t.Contains("grammar and/or spelling"))
            Assert.True(jx.TSMergeAndSend.Enabled)
            Assert.Contains("[[First Name]]", mail.HTMLBody)
        End Using
    End Sub

    ' An address Outlook cannot resolve stops Merge and Send before anything is sent, and the
    ' toolbar is given back, so that the user can correct it and send again.
    <Fact>
    Public Sub AnUnresolvedAddressStopsTheSendAndGivesTheToolbarBack()
        Using f As New AddinFixture
            Dim jx = OpenTemplate(f, 7, "1", "ann@smith.example")
            jx.ThisItem.To = "Nobody Known"
            Dim texts = f.AnswerMessageBoxes(DialogResult.OK)
            jx.TSMergeAndSend.PerformClick()
            Assert.Contains(texts, Function(t) t.Contains("'Nobody Known' is invalid"))
            Assert.Equal(0, f.Folder(Olk.OlDefaultFolders.olFolderSentMail).Items.Count)
            Assert.True(jx.TS.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub SavingTwiceKeepsOneFontRowPerField()
        Using f As New AddinFixture
            Db.Sql("insert into tblOutlookEmailTemplates (TemplateID, Category, SavedAs, Template) values (40, 'Letters', 'Old', x'00')")
            Dim jx = OpenTemplate(f, 40, "1", "ann@smith.example")
            Assert.Equal("Old - Email Template", jx.ULTemplateName.Text)
            InsertField(jx, "City")
            ' A saved template is saved in place (no dialog): the font row gets its MFID back.
            jx.SaveToolStripMenuItem.PerformClick()
            jx.SaveToolStripMenuItem.PerformClick()
            Assert.Equal(1, Db.Sql("select MFID from tblOutlookEmailTemplateMergeFields where TemplateID = 40").Rows.Count)
            Assert.NotEqual(DBNull.Value, CType(jx.UGFonts.DataSource, DataTable).Rows(0)("MFID"))
            ' Save As copies the font row to the new template and leaves the old one its own;
            ' saving the new one again updates its copy.
            Dim dialog = AnswerSaveAs("Letters", "Old v2")
            jx.SaveAsToolStripMenuItem.PerformClick()
            dialog.Dispose()
            jx.SaveToolStripMenuItem.PerformClick()
            Assert.Equal(1, Db.Sql("select MFID from tblOutlookEmailTemplateMergeFields where TemplateID = 40").Rows.Count)
            Assert.Equal(1, Db.Sql("select MFID from tblOutlookEmailTemplateMergeFields where TemplateID <> 40").Rows.Count)
        End Using
    End Sub
End Class
