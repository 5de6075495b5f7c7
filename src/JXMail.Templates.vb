' Part of an Outlook add-in form that edits email templates stored in SQL Server. Commands in the
' form save, create, open and load templates. Loading writes a template's bytes into the watched
' folder as an .oft file, then closes and disposes the form. IsThisHTML checks the open item's
' format and switches the merge-field tabs to match; activation and the font-grid handlers call it
' again each time. The font grid's rows are written to and deleted from a merge-field table. The
' fields m_TemplateID, m_Category and m_SavedAs carry the current template between the Save, New
' and Open paths, and -1 marks a template that has not been saved yet.
Imports System.Data.SqlClient
Imports Infragistics.Win.UltraWinGrid
Imports System.ComponentModel
Imports Microsoft.Office.Interop

Partial Public Class JXMail
    Inherits AddinExpress.OL.ADXOlForm

#Region " Private Properties "
#End Region

#Region " Controls "
#End Region

#Region " Methods & Functions "
#Region " Load & Prepare Template "
    ''' <summary>
    ''' Writes the stored template into the watched folder as "&lt;ID&gt;.oft", with its recipient
    ''' grid beside it as "&lt;ID&gt;_Recipients.xml", and then discards the open item. Errors are
    ''' only logged. The Finally block disposes this form whether loading worked or not, so nothing
    ''' may use the form after this call returns.
    ''' </summary>
    Private Sub LoadTemplate(ByVal ID As Long)
        Dim SQLConnect As New SqlConnection(JxAddin.ConnectionString)
        ' Turned on here and off again in Finally; the other Outlook-facing methods in this form
        ' use the same pairing.
        HandleSecurityManager(True)
        Try
            ' Errors from removing the previous draft are swallowed so that loading still goes
            ' ahead.
            DeleteDraft()
        Catch ex As Exception

        End Try

        Try
            Dim FolderPath As String = JxAddin.FolderWatcherName
            ' Strips one trailing backslash so the joins below give a single separator, e.g.
            ' "C:\Watch\" with ID 42 gives "C:\Watch\42.ofz".
            If FolderPath.EndsWith("\") = True Then FolderPath = FolderPath.Substring(0, FolderPath.Length - 1)

            ' The bytes go to a temporary .ofz name first and are renamed to .oft only after the
            ' whole file is written, so the .oft name never shows a partial file.
            Dim OFZPath As String = FolderPath & "\" & ID & ".ofz"
            If My.Computer.FileSystem.FileExists(OFZPath) = True Then My.Computer.FileSystem.DeleteFile(OFZPath)

            ' The connection is never opened here; DataAdapter.Fill opens a closed connection
            ' itself and closes it again afterwards.
            Dim SelectAdapter As New SqlDataAdapter("Select * From tblOutlookEmailTemplates WHERE TemplateID=@TemplateID", SQLConnect)
            SelectAdapter.SelectCommand.Parameters.AddWithValue("@TemplateID", ID)
            Dim cmdBuilder As New SqlCommandBuilder(SelectAdapter)
            Dim TDS As New DataSet("tblOutlookEmailTemplates")
            Dim FileBytes(0) As Byte
            Dim UpperByte As Integer = 0

            'fill the dataset
            SelectAdapter.Fill(TDS, "tblOutlookEmailTemplates")

            'get the binary data
            FileBytes = CType(TDS.Tables("tblOutlookEmailTemplates").Rows(0)("Template"), Byte())
            ' Rows(0) needs at least one row for this ID; with no row, or a DBNull Template value,
            ' the exception goes to the Catch and nothing is written. GetUpperBound gives length -
            ' 1, so an empty array gives -1 and writes zero bytes.
            UpperByte = FileBytes.GetUpperBound(0)

            'Write the binary data to disk
            Dim FileStream As New System.IO.FileStream(OFZPath, IO.FileMode.OpenOrCreate, IO.FileAccess.Write)
            FileStream.Write(FileBytes, 0, UpperByte + 1)
            FileStream.Close()
            FileStream.Dispose()

            SelectAdapter.Dispose()
            TDS.Dispose()
            cmdBuilder.Dispose()

            ' An older .oft for the same ID is removed first, because RenameFile fails if the
            ' target name already exists.
            If My.Computer.FileSystem.FileExists(FolderPath & "\" & ID & ".oft") = True Then _
            My.Computer.FileSystem.DeleteFile(FolderPath & "\" & ID & ".oft")

            'Save the datagrid recipients
            Dim RecipientPath As String = FolderPath & "\" & ID & "_Recipients.xml"
            If My.Computer.FileSystem.FileExists(RecipientPath) = True Then My.Computer.FileSystem.DeleteFile(RecipientPath)

            ' The whole DataSet that owns the recipient table is written together with its schema,
            ' so it can be read back with the same column types. If the grid has no DataTable
            ' source, no recipients file is written.
            Dim dt As DataTable = CType(DataGridView1.DataSource, DataTable)
            If dt Is Nothing = False Then
                dt.DataSet.WriteXml(RecipientPath, XmlWriteMode.WriteSchema)
                dt.Dispose()
            End If

            ' RenameFile below is given bare file names, which resolve against the current
            ' directory, so the directory must point at the watched folder first.
            My.Computer.FileSystem.CurrentDirectory = FolderPath
            My.Computer.FileSystem.RenameFile(ID & ".ofz", ID & ".oft")

            'Close this form so the template will now show when the user selects new
            If InspectorObj Is Nothing = False Then _
            CType(InspectorObj, Outlook._Inspector).Close(Outlook.OlInspectorClose.olDiscard)

        Catch ex As Exception
            ' Failures are logged and not rethrown; the caller cannot tell whether the file was
            ' written.
            MyDebug.HandleLogMsg("ERROR", "LoadTemplate", ex.Message & vbNewLine & ex.StackTrace)
        Finally
            SQLConnect.Close()
            SQLConnect.Dispose()
            Me.Dispose()
            HandleSecurityManager(False)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the draft whose entry ID JxAddin holds and clears that ID in every case, so a second
    ''' call does nothing until a new ID is stored.
    ''' </summary>
    Private Sub DeleteDraft()
        Dim ns As Outlook._NameSpace = Nothing
        Dim oMail As Outlook._MailItem = Nothing
        Try
            If JxAddin.DraftEmailEntryID <> "" Then
                ns = olApp.GetNamespace("MAPI")
                oMail = CType(ns.GetItemFromID(JxAddin.DraftEmailEntryID, System.Reflection.Missing.Value), Outlook._MailItem)
                If oMail Is Nothing = False Then
                    oMail.Delete()
                    ' Looks the item up again by the same entry ID after the first Delete; if it
                    ' can still be found, for example after being moved into Deleted Items, it is
                    ' deleted a second time.
                    oMail = CType(ns.GetItemFromID(JxAddin.DraftEmailEntryID, System.Reflection.Missing.Value), Outlook._MailItem)
                    If oMail Is Nothing = False Then
                        oMail.Delete()
                    End If
                End If
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "DeleteDraft", ex.Message & vbNewLine & ex.StackTrace)
        Finally
            If oMail Is Nothing = False Then
                Marshal.ReleaseComObject(oMail)
            End If

            If ns Is Nothing = False Then
                Marshal.ReleaseComObject(ns)
            End If

            ' Cleared in Finally, so a failed delete also forgets the ID.
            JxAddin.DraftEmailEntryID = ""
        End Try
    End Sub

    Private Sub CleanUpMergeFields()
    End Sub
#End Region

#Region " Form Activated "
    ''' <summary>
    ''' The one-time setup runs only while m_ThisCaption is empty; IsThisHTML sets the caption, so
    ''' later activations skip this block.
    ''' </summary>
    Private Sub JXMail_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Dim ThisInspector As Outlook._Inspector = Nothing

        Try
            HandleSecurityManager(True)

            If m_ThisCaption = "" Then
                IsThisHTML()

                ThisInspector = ThisItem.GetInspector
                ThisInspector.WindowState = Outlook.OlWindowState.olMaximized
                ThisInspector.Activate()

                ' Starts Timer2 with a 500 ms interval once the inspector has been maximised and
                ' activated.
                Timer2.Interval = 500
                Timer2.Enabled = True
            End If

        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "Form Activated", ex.Message & vbNewLine & ex.StackTrace)
            MyDebug.HandleError(ex, "Form Activated")
        Finally
            If Not ThisInspector Is Nothing Then Marshal.ReleaseComObject(ThisInspector)
            HandleSecurityManager(False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the current item is HTML and adjusts the tabs to match. Without an HTML
    ''' editor it builds the dictionary and hides the expandable group box. The grid event handlers
    ''' call this on every use, so the format and the tabs are checked again each time.
    ''' </summary>
    Private Function IsThisHTML() As Boolean
        Dim myInspector As Outlook.Inspector = Nothing
        Dim bIsHTML As Boolean = False
        Dim ThisHTMLDoc As mshtml.HTMLDocument = Nothing

        HandleSecurityManager(True)

        Try
            myInspector = CType(InspectorObj, Outlook.Inspector)
            ThisHTMLDoc = CType(myInspector.HTMLEditor, mshtml.HTMLDocument)
        Catch ex As Exception

        End Try

        If ThisHTMLDoc Is Nothing = True Then
            MakeJxDictionary()
            UltraExpandableGroupBox1.Expanded = False
            UltraExpandableGroupBox1.Visible = False
        End If

        Try
            Dim MovedTabs As Boolean = False

            ' Keeps references to the two tab pages the first time, so pages removed from
            ' TabControl1 can be inserted again later. MovedTabs records that this is that first
            ' call, and it stops the plain-text message box from appearing then.
            If Tab1 Is Nothing = True Or Tab2 Is Nothing = True Then
                If Tab1 Is Nothing = True Then Tab1 = Me.TabPage1
                If Tab2 Is Nothing = True Then Tab2 = Me.TabPage3
                MovedTabs = True
            End If

            myInspector = ThisItem.GetInspector

            ' The major version is read once from the version string's prefix, e.g.
            ' "16.0.5000.1000" gives 16. A prefix not listed here leaves m_Version at 0, which
            ' makes the check below use EditorType.
            If m_Version = 0 Then
                Dim OLVersion As String = olApp.Version
                If OLVersion.StartsWith("9") = True Then m_Version = 9
                If OLVersion.StartsWith("10") = True Then m_Version = 10
                If OLVersion.StartsWith("11") = True Then m_Version = 11
                If OLVersion.StartsWith("12") = True Then m_Version = 12
                If OLVersion.StartsWith("14") = True Then m_Version = 14
                If OLVersion.StartsWith("15") = True Then m_Version = 15
                If OLVersion.StartsWith("16") = True Then m_Version = 16
            End If

            ' For versions above 9 the item's BodyFormat decides; for 9 (and for an unrecognised
            ' version) the inspector's EditorType decides.
            If m_Version > 9 Then
                If ThisItem.bodyformat = Outlook.OlBodyFormat.olFormatHTML Then bIsHTML = True
            Else
                If myInspector.EditorType = Outlook.OlEditorType.olEditorHTML Then bIsHTML = True
            End If

            If m_Version = 10 Or m_Version = 11 Then m_IsWord = myInspector.IsWordMail

            m_ThisCaption = myInspector.Caption

            ' With four pages, Tab2 is always taken out. The HTML branch below then needs exactly
            ' two pages before it puts Tab1 back at the front. The plain-text branch removes Tab1
            ' only when three pages remain, so repeated calls do not remove pages twice.
            If TabControl1.TabPages.Count = 4 Then
                TabControl1.TabPages.Remove(Tab2)
            End If

            If bIsHTML = True Then
                If TabControl1.TabPages.Count = 2 Then _
                         TabControl1.TabPages.Insert(0, Tab1)

                ToolStripButton3.Visible = False

                m_ThisFormat = "HTML"

                Return True
            Else
                If TabControl1.TabPages.Count = 3 Then
                    TabControl1.TabPages.Remove(Tab1)
                    ToolStripButton3.Visible = True
                    If MovedTabs = False Then _
                    MsgBox("You've changed this email format to Plain Text which disables the Merge fields." & vbNewLine & vbNewLine & _
                               "To enable the Merge fields:" & vbNewLine & _
                               "     1) Change the email fromat back to HTML." & vbNewLine & _
                               "     2) Click the red flag in the Ixrenia toolbar.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Ixrenia Email")
                    m_ThisFormat = ""
                End If

                Return False
            End If

        Catch ex As Exception
            ' Errors are shown to the user and reported as "not HTML", so callers treat a failed
            ' check as plain text.
            MsgBox(ex.Message)
            Return False
        Finally
            If Not myInspector Is Nothing Then Marshal.ReleaseComObject(myInspector)
            HandleSecurityManager(False)
        End Try
    End Function

    ''' <summary>
    ''' Runs after the form is shown. It copies recipients from a grid that has exactly one row,
    ''' sets the sending account on supported versions, and refreshes the signature for a template
    ''' that was already saved.
    ''' </summary>
    Private Sub JXMail_ADXAfterFormShow() Handles Me.ADXAfterFormShow
        Dim AcctSend As Object = Nothing 'Outlook.Account
        Dim UserAccount As Object = Nothing 'Outlook.Account
        Dim UserAccountCol As Object = Nothing 'Outlook.Accounts
        Dim SessionCol As Object = Nothing
        Dim ConfigInfo As EmailAccounts

        Try
            HandleSecurityManager(True)

            'if the datagrid has only one record, populate the To,CC,Bcc from the 
            'datagrid
            If DataGridView1.Rows.Count = 1 Then
                ThisItem.To = CType(DataGridView1.Rows(0).Cells("To").Value, String)
                ' Appending an empty string coerces the cell value to a string, so an empty Cc or
                ' Bcc cell becomes "".
                ThisItem.CC = DataGridView1.Rows(0).Cells("Cc").Value & ""
                ThisItem.BCC = DataGridView1.Rows(0).Cells("Bcc").Value & ""
            End If

            'Find and select the default user configured address for the selected sender
            If olApp.Version.StartsWith("16") Or olApp.Version.StartsWith("15") Or olApp.Version.StartsWith("14") Or olApp.Version.StartsWith("12") Then
                AcctSend = ThisItem

                ConfigInfo = New EmailAccounts(olApp.Version)

                If ConfigInfo.DefaultEmail <> "" Then
                    SessionCol = olApp.Session
                    UserAccountCol = SessionCol.accounts
                    For Each UserAccount In UserAccountCol
                        ' The configured account is matched by DisplayName, and the first match
                        ' wins. If nothing matches, Outlook's own choice of account stays.
                        If UserAccount.DisplayName = ConfigInfo.DefaultAccount Then
                            AcctSend.SendUsingAccount = UserAccount
                            Exit For
                        End If
                    Next
                End If
            End If

            ' A positive ID means the template exists in the database; -1 and 0 both skip the
            ' signature step.
            If m_TemplateID > 0 Then
                FindReplaceSig(True)
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            MyDebug.HandleLogMsg("ERROR", "JXMail_ADXAfterFormShow", ex.Message & vbNewLine & ex.StackTrace)
        Finally
            If AcctSend Is Nothing = False Then Marshal.ReleaseComObject(AcctSend)
            If UserAccount Is Nothing = False Then Marshal.ReleaseComObject(UserAccount)
            If UserAccountCol Is Nothing = False Then Marshal.ReleaseComObject(UserAccountCol)
            If SessionCol Is Nothing = False Then Marshal.ReleaseComObject(SessionCol)
            HandleSecurityManager(False)
        End Try
    End Sub

#End Region

#End Region

#Region " UGFonts Events "
    Private Sub UGFonts_BeforeCellActivate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs) Handles UGFonts.BeforeCellActivate
        Try
            If Me.IsThisHTML = True Then
                ' In HTML mode only the MergeField column can be activated; other cells are
                ' skipped when the user moves onto them.
                If e.Cell.Column.ToString <> "MergeField" Then e.Cell.IgnoreRowColActivation = True
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "UGFonts_BeforeCellActivate", ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the grid's own delete prompt with a Yes/No/Cancel box. Only Yes continues. For each
    ''' selected row it removes that merge field's text from the body and deletes its database row.
    ''' </summary>
    Private Sub UGFonts_BeforeRowsDeleted(sender As Object, e As BeforeRowsDeletedEventArgs) Handles UGFonts.BeforeRowsDeleted
        Dim MergeHelpers As New MergeHelpers

        Try
            If Me.IsThisHTML = True Then
                e.DisplayPromptMsg = False
                If MessageBox.Show("Are you sure you want to delete the selected rows?", "Ixrenia Email", _
                                       MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    Dim row As Infragistics.Win.UltraWinGrid.UltraGridRow
                    For Each row In e.Rows
                        StoreBody()
                        Dim MergeField As String = CStr(MergeHelpers.MakeField(CStr(row.Cells("MergeField").Value)))
                        ' CR and LF characters are stripped before the replace, so the body is
                        ' written back without line breaks. Every occurrence of the field text
                        ' built by MakeField is then removed from it.
                        Dim CleanDoc As String = Replace(m_MyDocument, vbLf, "")
                        CleanDoc = Replace(CleanDoc, vbCr, "")
                        ThisItem.HTMLBody = Replace(CleanDoc, MergeField, "")
                        ' The row is deleted by MFID. A row that was never saved has a DBNull
                        ' MFID, and CLng throws on it; the Catch then logs the error and stops the
                        ' loop.
                        DeleteUGFont(CLng(row.Cells("MFID").Value))
                    Next
                End If
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "UGFonts_BeforeRowsDeleted", ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub UGFonts_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles UGFonts.InitializeLayout
        ' Cells in the font grid cannot be edited directly.
        e.Layout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
    End Sub

#Region " DB Handlers "
    ''' <summary>
    ''' Deletes one merge-field font row by its key. Errors are logged and not rethrown, so the
    ''' caller carries on either way.
    ''' </summary>
    Private Sub DeleteUGFont(ByVal MFID As Long)
        Dim SQLConnect As New SqlConnection(JxAddin.ConnectionString)

        Try
            SQLConnect.Open()

            Dim SQLCmd As New SqlCommand("delete from tblOutlookEmailTemplateMergeFields WHERE MFID = @MFID", SQLConnect)
            SQLCmd.CommandType = CommandType.Text
            SQLCmd.Parameters.AddWithValue("@MFID", MFID)
            SQLCmd.ExecuteNonQuery()
            SQLCmd.Dispose()

        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "DeleteUGFont", ex.Message & vbNewLine & ex.StackTrace)
        Finally
            SQLConnect.Close()
            SQLConnect.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Saves every grid row that has pending changes. The grid index is passed on as the DataTable
    ''' row index, so the grid must list the rows in the table's own order.
    ''' </summary>
    Private Sub UGFontUpdate()
        Dim dt As DataTable = CType(UGFonts.DataSource, DataTable)
        Dim i As Integer = 0

        'Insert/Update the font attributes in the dB
        For i = 0 To UGFonts.Rows.Count - 1
            If UGFonts.Rows(i).DataChanged = True Then IUUGFont(i)
        Next
    End Sub

    ''' <summary>
    ''' Inserts or updates one merge-field font row through a stored procedure. A row without a key
    ''' is sent with MFID 0, and the procedure's return value becomes the row's key, e.g. a new row
    ''' sent as 0 that comes back as 42 gets 42 in its MFID cell.
    ''' </summary>
    Private Sub IUUGFont(ByVal i As Integer)
        Dim SQLConnect As New SqlConnection(JxAddin.ConnectionString)
        Dim ThisRow As DataRow = CType(UGFonts.DataSource, DataTable).Rows(i)
        Dim MFID As Long = 0

        Try
            SQLConnect.Open()

            If ThisRow("MFID") IsNot DBNull.Value Then MFID = CLng(ThisRow("MFID"))

            'Create/Populate/Execute the SQL Command object
            Dim SQLCmd As New SqlCommand("proc_EmailHandleMergeFonts", SQLConnect)
            Dim RetID As New SqlParameter("@ID", SqlDbType.Int)
            RetID.Direction = ParameterDirection.ReturnValue
            SQLCmd.Parameters.Add(RetID)
            SQLCmd.Parameters.AddWithValue("@MFID", MFID)
            SQLCmd.Parameters.AddWithValue("@TemplateID", m_TemplateID)
            SQLCmd.Parameters.AddWithValue("@MergeField", ThisRow("MergeField"))
            SQLCmd.Parameters.AddWithValue("@FontName", ThisRow("FontName"))
            SQLCmd.Parameters.AddWithValue("@FontSize", ThisRow("FontSize"))
            SQLCmd.Parameters.AddWithValue("@FontColor", ThisRow("FontColor"))
            ' Boolean columns are sent to the procedure as 0 or 1.
            SQLCmd.Parameters.AddWithValue("@Bold", IIf(ThisRow("Bold") = False, 0, 1))
            SQLCmd.Parameters.AddWithValue("@Italic", IIf(ThisRow("Italic") = False, 0, 1))
            SQLCmd.Parameters.AddWithValue("@Strikeout", IIf(ThisRow("Strikeout") = False, 0, 1))
            SQLCmd.Parameters.AddWithValue("@Underline", IIf(ThisRow("Underline") = False, 0, 1))
            SQLCmd.Parameters.AddWithValue("@GUID", m_ThisGUID)

            SQLCmd.CommandType = CommandType.StoredProcedure
            SQLCmd.ExecuteNonQuery()

            If RetID.Value <> MFID Then UGFonts.Rows(i).Cells("MFID").Value = RetID.Value

            ' Update commits the new MFID and the other cell values from the grid row back to the
            ' bound DataTable.
            UGFonts.Rows(i).Refresh()
            UGFonts.Rows(i).Update()

        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "IUUGFont", ex.Message & vbNewLine & ex.StackTrace)
            MyDebug.HandleError(ex, "Insert/Update Font")
        Finally
            SQLConnect.Close()
            SQLConnect.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Maps a point size to an HTML font size from "1" to "7": up to 8 gives "1", 9-10 "2", 11-12
    ''' "3", 13-14 "4", 15-18 "5", 19-24 "6" and 25-36 "7". For example, 11 gives "3", and any size
    ''' above 36 keeps the initial "1".
    ''' </summary>
    Public Function FixFontSize(ByVal size As Integer) As String
        Dim result As String = "1"

        If size <= 8 Then result = "1"
        If size > 8 And size <= 10 Then result = "2"
        If size > 10 And size <= 12 Then result = "3"
        If size > 12 And size <= 14 Then result = "4"
        If size > 14 And size <= 18 Then result = "5"
        If size > 18 And size <= 24 Then result = "6"
        If size > 24 And size <= 36 Then result = "7"

        Return result
    End Function
#End Region

#End Region

#Region " Save "
    Private Sub SaveToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        ' -1 marks a template that has never been saved, so Save falls through to Save As, which
        ' asks for a name and category.
        If m_TemplateID = -1 Then
            SaveAs()
        Else
            SaveTemplate()
        End If
    End Sub

    Private Sub SaveAsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveAsToolStripMenuItem.Click
        SaveAs()
    End Sub

    ''' <summary>
    ''' Opens the Save dialog in "SAVE" mode with the current ID, category and name filled in. On OK
    ''' it takes the ID, category and name the dialog returns and then writes the template. The
    ''' dialog is disposed and set to Nothing afterwards, so every call builds a fresh one.
    ''' </summary>
    Private Sub SaveAs()
        Try
            If m_frmSave Is Nothing = True Then m_frmSave = New Save

            m_frmSave.TemplateID = m_TemplateID
            m_frmSave.SaveAsCategory = m_Category
            m_frmSave.SaveAsName = m_SavedAs
            m_frmSave.Mode = "SAVE"

            m_frmSave.ShowDialog(Me.ParentForm)

            If m_frmSave.DialogResult = Windows.Forms.DialogResult.OK Then
                m_TemplateID = CType(m_frmSave.TemplateID, Long)
                m_Category = CType(m_frmSave.SaveAsCategory, String)
                m_SavedAs = CType(m_frmSave.SaveAsName, String)

                SaveTemplate()
            End If

            m_frmSave.Close()
            m_frmSave.Dispose()
            m_frmSave = Nothing

        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "SaveAs", ex.Message & vbNewLine & ex.StackTrace)
            MyDebug.HandleError(ex, "SaveAs")
        End Try
    End Sub
#End Region

#Region " New "
    Private Sub ToolStripButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        Dim result As New Windows.Forms.DialogResult

        ' Yes saves first, No goes straight to a new template, and Cancel leaves everything
        ' unchanged.
        result = MessageBox.Show("Do you want to save changes to this email template before creating a new one?", "Ixrenia - Create New Template", _
                                      MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

        If result = Windows.Forms.DialogResult.Yes Then
            ' IDs 0 and -1 are both treated as unsaved and set to -1 before Save As.
            If m_TemplateID = -1 Or m_TemplateID = 0 Then
                m_TemplateID = -1
                SaveAs()
            Else
                SaveTemplate()
            End If
        ElseIf result = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        OpenAsNewTemplate()
    End Sub

    Private Sub ToolStripSplitButton1_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripSplitButton1.ButtonClick
        If m_TemplateID = -1 Or m_TemplateID = 0 Then
            m_TemplateID = -1
            SaveAs()
        Else
            SaveTemplate()
        End If
    End Sub

    ''' <summary>
    ''' Turns the open item into an unsaved "(New)" template. It resets the ID, category and name,
    ''' marks every font row deleted and clears the message itself.
    ''' </summary>
    Private Sub OpenAsNewTemplate()
        Try
            m_TemplateID = -1
            m_Category = ""
            m_SavedAs = "(New)"

            ULTemplateName.Text = m_SavedAs & " - Email Template"

            Dim dt As New DataTable

            dt = CType(UGFonts.DataSource, DataTable)

            For Each dr As DataRow In dt.Rows
                ' DataRow.Delete marks saved rows as Deleted instead of removing them; they stay
                ' in the table until AcceptChanges is called.
                dr.Delete()
            Next

            UGFonts.DataSource = dt

            FixThisTemplate()
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "New Template ", ex.Message & vbNewLine & ex.StackTrace)
            MyDebug.HandleError(ex, "New Template")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the subject, the inserted HTML and all attachments, then sets the body to a single
    ''' non-breaking space. The counter i records the last step reached and is added to any logged
    ''' error.
    ''' </summary>
    Private Sub FixThisTemplate()
        Dim i As Integer = 0

        Try
            If ThisItem Is Nothing Then Exit Sub

            i = 1
            InsertHTML("", False)
            ThisItem.Subject = ""

            i = 2
            Try
                If ThisItem.Attachments.Count > 0 Then
                    i = 3
                    ' Removes attachments from the last index down to 1, because the collection
                    ' renumbers after each removal. Errors here are swallowed so the body is still
                    ' reset.
                    For x As Integer = ThisItem.Attachments.Count To 1 Step -1
                        ThisItem.Attachments.Remove(x)
                        i = 4
                    Next x
                End If
            Catch ex As Exception

            End Try
            ThisItem.HTMLBody = "&nbsp;"

        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "New Template " & i.ToString, ex.Message & vbNewLine & ex.StackTrace)
            MyDebug.HandleError(ex, "New Template")
        End Try
    End Sub

#End Region

#Region " Open "
    ''' <summary>
    ''' Opens the same Save dialog in "OPEN" mode. When the user confirms a template other than the
    ''' one already open, that template is loaded, and loading disposes this form.
    ''' </summary>
    Private Sub OpenTemplate()
        'Offer the user a choice of existing templates to open
        Try
            Dim frmSel As New Save
            Dim NewID As Long

            frmSel.TemplateID = m_TemplateID
            frmSel.SaveAsCategory = m_Category
            frmSel.SaveAsName = m_SavedAs
            frmSel.Mode = "OPEN"

            frmSel.ShowDialog(Me.ParentForm)

            If frmSel.DialogResult = Windows.Forms.DialogResult.OK Then
                NewID = CType(frmSel.TemplateID, Long)

                frmSel.Close()
                frmSel.Dispose()

                If m_TemplateID <> NewID Then
                    LoadTemplate(NewID)
                End If
            End If

        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "OpenTemplate", ex.Message & vbNewLine & ex.StackTrace)
            MyDebug.HandleError(ex, "OpenTemplate")
        End Try
    End Sub
#End Region
End Class
