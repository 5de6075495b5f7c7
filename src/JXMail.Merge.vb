' Drives a mail-merge panel in an Outlook add-in form. It loads merge field names and per-field
' font settings from SQL Server stored procedures and fills the recipient grid from an XML file,
' which it deletes after reading. Double-clicking a field inserts it into the open message through
' Word or the HTML editor, and appends a font row to the UGFonts grid's table. RunMerge saves the
' message as a template and passes it, with that table and each recipient row, to MergeHelpers or
' to a frmSendEmail window. Outlook and Word work is bracketed by HandleSecurityManager(True) and
' HandleSecurityManager(False).
Imports System.Data.SqlClient
Imports System.Xml
Imports Microsoft.Office.Interop
Imports Plugin = System.Reflection
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinGrid
Imports SharedInterface

Partial Public Class JXMail
    Inherits AddinExpress.OL.ADXOlForm

    ''' <summary>
    ''' Casts the add-in module's host application to the Outlook application interface. RunMerge
    ''' hands this to frmSendEmail and MergeHelpers.
    ''' </summary>
    Private ReadOnly Property olApp() As Microsoft.Office.Interop.Outlook._Application
        Get
            Return DirectCast(AddinExpress.MSO.ADXAddinModule.CurrentInstance.HostApplication, Microsoft.Office.Interop.Outlook._Application)
        End Get
    End Property

    ''' <summary>
    ''' Gives typed access to the running add-in module, which supplies the shared connection
    ''' string, the watched folder path and the email handling setting.
    ''' </summary>
    Private ReadOnly Property JxAddin As AddinModule
        Get
            Return DirectCast(AddinExpress.MSO.ADXAddinModule.CurrentInstance, AddinModule)
        End Get
    End Property

#Region "Properties"


    Private Property ThisEmailAttachments() As Microsoft.Office.Interop.Outlook.Attachments
        Get
            Return m_EmailAttachments
        End Get
        Set(ByVal value As Microsoft.Office.Interop.Outlook.Attachments)
            m_EmailAttachments = value
        End Set
    End Property


    ''' <summary>
    ''' Sends one of two custom window messages to the add-in module: the first when enabling and
    ''' the second when disabling. Callers pair a True call before Outlook or Word work with a False
    ''' call after it, mostly in Finally. Any exception from the send is discarded, so this never
    ''' stops the caller.
    ''' </summary>
    Private Sub HandleSecurityManager(ByVal EnableSecurity As Boolean)
        Try
            If EnableSecurity Then
                AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES14, IntPtr.Zero, IntPtr.Zero)
            Else
                AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES15, IntPtr.Zero, IntPtr.Zero)
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Load Merge Fields"
    ''' <summary>
    ''' Opens one connection for both stored procedures. If opening fails it logs, shows an error
    ''' and returns before touching any control, so m_MergedFields and the buttons are left as they
    ''' were.
    ''' </summary>
    Private Sub LoadMergeFields()
        Dim SDA As SqlDataAdapter = New SqlDataAdapter
        Dim DS As DataSet = New DataSet
        Dim cnstr As String = JxAddin.GetSharedValue("s_ConnectionString")
        Dim m_conn As SqlConnection = New SqlConnection(cnstr)
        Try
            m_conn.Open()
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "No Connection String", "LoadMergeFields")
            MyDebug.HandleError(ex, "No Connection To Database" + vbNewLine + "Try to restart Ixrenia.")
            Exit Sub
        End Try
        Try

            Dim sqlCmd As SqlCommand = New SqlCommand("proc_EmailMergeFields", m_conn)
            sqlCmd.CommandType = CommandType.StoredProcedure

            SDA.SelectCommand = sqlCmd
            SDA.Fill(DS)

            ' The first column of each row is a merge field name. Setting Sorted after the loop
            ' keeps ListBox1 alphabetical.
            If DS.Tables.Count > 0 Then
                For Each myrow As DataRow In DS.Tables(0).Rows
                    Me.ListBox1.Items.Add(myrow.Item(0))

                Next
                Me.ListBox1.Sorted = True
            End If

            SDA = New SqlDataAdapter
            DS = New DataSet
            sqlCmd = New SqlCommand("proc_EmailTemplateMergeFields", m_conn)
            sqlCmd.CommandType = CommandType.StoredProcedure
            ' A TemplateID of -1 is passed as 0. A second result set, when returned, supplies
            ' Category and SavedAs for the template heading.
            If m_TemplateID = -1 Then
                sqlCmd.Parameters.AddWithValue("@TemplateID", 0)
            Else
                sqlCmd.Parameters.AddWithValue("@TemplateID", m_TemplateID)
            End If

            SDA.SelectCommand = sqlCmd
            SDA.Fill(DS)
            m_ThisGUID = Guid.NewGuid.ToString
            If DS.Tables.Count = 2 Then
                If DS.Tables(1).Rows.Count > 0 Then
                    ' CStr throws on a DBNull Category or SavedAs. That error lands in the Catch
                    ' below and skips the rest of the grid layout and the recipients load.
                    m_Category = CStr(DS.Tables(1).Rows(0)("Category"))
                    m_SavedAs = CStr(DS.Tables(1).Rows(0)("SavedAs"))
                    ULTemplateName.Text = m_SavedAs + " - Email Template"
                End If

            End If

            ' ListBox1_DoubleClick and RunMerge cast this DataSource back to a DataTable, so it
            ' must stay one. Each column named in the layout lines below must exist in the result,
            ' or the lookup throws into the Catch.
            Me.UGFonts.DataSource = DS.Tables(0)

            Me.UGFonts.DisplayLayout.Bands(0).Columns.Item("FontColor").Style = 16
            Me.UGFonts.DisplayLayout.Bands(0).Columns.Item("FontName").Style = 26

            ' Binds a drop-down list of seven fixed sizes, from 8 to 36, to the FontSize column,
            ' so sizes are picked only from these values.
            Me.UGFonts.DisplayLayout.ValueLists.Add("FontSize")
            Me.UGFonts.DisplayLayout.ValueLists("FontSize").ValueListItems.Add(8)
            Me.UGFonts.DisplayLayout.ValueLists("FontSize").ValueListItems.Add(10)
            Me.UGFonts.DisplayLayout.ValueLists("FontSize").ValueListItems.Add(12)
            Me.UGFonts.DisplayLayout.ValueLists("FontSize").ValueListItems.Add(14)
            Me.UGFonts.DisplayLayout.ValueLists("FontSize").ValueListItems.Add(18)
            Me.UGFonts.DisplayLayout.ValueLists("FontSize").ValueListItems.Add(24)
            Me.UGFonts.DisplayLayout.ValueLists("FontSize").ValueListItems.Add(36)
            Me.UGFonts.Rows.Band.Columns("FontSize").ValueList = UGFonts.DisplayLayout.ValueLists("FontSize")
            Me.UGFonts.DisplayLayout.Bands(0).Columns.Item("FontSize").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList

            ' MFID and TemplateID remain in the table but are hidden. ListBox1_DoubleClick fills
            ' TemplateID for each new row.
            Me.UGFonts.DisplayLayout.Bands(0).Columns.Item("MFID").Hidden = True
            Me.UGFonts.DisplayLayout.Bands(0).Columns.Item("TemplateID").Hidden = True

            Me.UGFonts.DisplayLayout.Bands(0).Columns.Item("FontSize").Header.Caption = "Size"
            Me.UGFonts.DisplayLayout.Bands(0).Columns.Item("FontName").Header.Caption = "Font"
            Me.UGFonts.DisplayLayout.Bands(0).Columns.Item("FontColor").Header.Caption = "Color"

            Me.UGFonts.DisplayLayout.Bands(0).Columns("MergeField").Header.Caption = "Merged Field"
            Me.UGFonts.DisplayLayout.Bands(0).Columns.Item("MergeField").Header.Fixed = True
            Me.UGFonts.DisplayLayout.Bands(0).Columns.Item("Bold").Header.Caption = "B"
            Me.UGFonts.DisplayLayout.Bands(0).Columns.Item("Italic").Header.Caption = "I"
            Me.UGFonts.DisplayLayout.Bands(0).Columns.Item("Strikeout").Header.Caption = "S"
            Me.UGFonts.DisplayLayout.Bands(0).Columns.Item("Underline").Header.Caption = "U"

            ' Each one-letter caption is drawn in the style it stands for, e.g. "B" in bold.
            Me.UGFonts.DisplayLayout.Bands(0).Columns.Item("Bold").Header.Appearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
            Me.UGFonts.DisplayLayout.Bands(0).Columns.Item("Italic").Header.Appearance.FontData.Italic = Infragistics.Win.DefaultableBoolean.True
            Me.UGFonts.DisplayLayout.Bands(0).Columns.Item("Strikeout").Header.Appearance.FontData.Strikeout = Infragistics.Win.DefaultableBoolean.True
            Me.UGFonts.DisplayLayout.Bands(0).Columns.Item("Underline").Header.Appearance.FontData.Underline = Infragistics.Win.DefaultableBoolean.True

            ' Looks first for a file named with the template ID, then falls back to plain
            ' Recipients.xml in the same folder. For example, template 12 tries folder +
            ' "12_Recipients.xml", and m_TemplateID -1 tries "-1_Recipients.xml".
            Dim RecipientsFile As String = JxAddin.FolderWatcherName + CStr(m_TemplateID) + "_Recipients.xml"
            If Not My.Computer.FileSystem.FileExists(RecipientsFile) Then
                RecipientsFile = JxAddin.FolderWatcherName + "Recipients.xml"
            End If

            ' Table 0 holds one row per recipient. Table 1, if present, supplies Note, ActionDes
            ' and ActionNote from its first row. The file is deleted once read, even when it held
            ' no rows, so each recipients file feeds only one load.
            If My.Computer.FileSystem.FileExists(RecipientsFile) Then
                DS = New DataSet
                DS.ReadXml(RecipientsFile)
                If DS.Tables.Count > 0 Then
                    If DS.Tables(0).Rows.Count > 0 Then
                        m_HasReicpients = True
                        Me.DataGridView1.DataSource = DS.Tables(0)
                        Me.DataGridView1.Refresh()
                        m_RecipCount = DataGridView1.RowCount
                        Me.TSSCount.Text = "Recipients: " + CStr(m_RecipCount)
                    End If
                    If DS.Tables.Count > 1 Then
                        If DS.Tables(1).Rows.Count > 0 Then
                            ' Each of these columns must exist and be non-null in the file's
                            ' second table, or the load stops in the Catch.
                            Me.tNote.Text = CStr(DS.Tables(1).Rows(0)("Note"))
                            Me.tActionDes.Text = CStr(DS.Tables(1).Rows(0)("ActionDes"))
                            Me.tActionNote.Text = CStr(DS.Tables(1).Rows(0)("ActionNote"))
                        End If

                    End If
                End If
                My.Computer.FileSystem.DeleteFile(RecipientsFile)
            End If

            LoadFonts()

        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "LoadMergeFields", ex.Message + vbNewLine + ex.StackTrace)
            MyDebug.HandleError(ex, "LoadMergeFields")
        Finally
            ' The connection is closed here whether or not the load succeeded.
            SDA.Dispose()
            DS.Dispose()
            m_conn.Close()
            m_conn.Dispose()
        End Try
        ' Runs both after success and after a caught load error. It resets the fields recorded for
        ' this message and calls HandleButtons with False.
        m_MergedFields.Clear()
        HandleButtons(False)

    End Sub

#End Region


    ''' <summary>
    ''' Inserts text at the caret of the open item. In HTML format, if Word's editor is unavailable
    ''' but the HTML editor is, the text is styled by AddFontStyle and pasted as HTML; otherwise it
    ''' goes through Word's Selection. Merge fields are first passed through MergeHelpers.MakeField
    ''' and followed by a space. Any other format appends the raw text to the end of Body without
    ''' MakeField, so a merge field lands as its bare name.
    ''' </summary>
    Private Sub InsertHTML(ByVal strPlainText As String, ByVal IsMergeField As Boolean)

        Dim ThisWord As Word.Document = Nothing
        Dim WordApp As Word.Application = Nothing
        Dim selection As Word.Selection = Nothing
        Dim htmldoc As mshtml.HTMLDocument = Nothing
        Dim AddImage As Boolean = False

        HandleSecurityManager(True)


        Dim objMerge As MergeHelpers = New MergeHelpers
        Try
            Dim ThisText As String = ""

            ' HTMLEditor may not be available; the error is ignored and htmldoc stays Nothing,
            ' which steers the branch below.
            Try
                htmldoc = CType(ThisItem.GetInspector.HTMLEditor, mshtml.HTMLDocument)
            Catch ex As Exception
            End Try
            If m_ThisFormat = "HTML" Then
                ThisWord = CType(ThisItem.GetInspector.WordEditor, Word.Document)
                If ThisWord Is Nothing And Not htmldoc Is Nothing Then

                    If IsMergeField Then
                        ThisText = AddFontStyle(CStr(objMerge.MakeField(strPlainText))) + " "
                    Else
                        ' Plain text pasted as HTML would lose its line breaks, so each CRLF
                        ' becomes a <br> tag.
                        ThisText = Replace(AddFontStyle(strPlainText), vbCrLf, "<br>")
                    End If
                    CType(htmldoc.selection.createRange, mshtml.IHTMLTxtRange).pasteHTML(ThisText)
                Else

                    If IsMergeField Then
                        ThisText = objMerge.MakeField(strPlainText) & " "
                    Else
                        ThisText = strPlainText
                    End If

                    WordApp = ThisWord.Application
                    selection = WordApp.Selection


                    If WordApp.Application.FocusInMailHeader Then
                        With WordApp.Selection.Document
                            .GoTo(Word.WdGoToItem.wdGoToSection, Word.WdGoToItem.wdGoToSection)
                        End With
                        selection.InsertAfter(ThisText)
                    Else
                        selection.InsertAfter(ThisText)
                    End If
                    ' InsertAfter extends the selection over the new text. Collapsing to its end
                    ' puts the caret after it, so the next double-click inserts after this field
                    ' instead of replacing it.
                    selection.Collapse(Word.WdCollapseDirection.wdCollapseEnd)
                End If
            Else

                ThisItem.Body = ThisItem.Body + strPlainText
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "InsertHTML", ex.Message + vbNewLine + ex.StackTrace)
        Finally
            ' Releases the Word wrappers taken above and switches the security mode back, even
            ' after an error.
            If Not ThisWord Is Nothing Then
                Marshal.ReleaseComObject(ThisWord)
            End If
            If Not WordApp Is Nothing Then
                Marshal.ReleaseComObject(WordApp)
            End If
            If Not selection Is Nothing Then
                Marshal.ReleaseComObject(selection)
            End If
            HandleSecurityManager(False)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites Ixrenia.dic from every ListBox1 item, one per line, so merge field names pass
    ''' spell checking. An empty list gives an empty file. If the delete fails, the old file is kept
    ''' and not rewritten.
    ''' </summary>
    Private Sub MakeJxDictionary()
        Dim DictionaryFile As String = JxAddin.FolderWatcherName + "Ixrenia.dic"
        Dim MyDictionary As Microsoft.Office.Interop.Word.Dictionary = Nothing
        Dim ThisWord As Word.Document = Nothing
        Dim WordApp As Microsoft.Office.Interop.Word.Application = Nothing
        Dim NewFile As String = ""
        Try
            Try
                If My.Computer.FileSystem.FileExists(DictionaryFile) Then
                    My.Computer.FileSystem.DeleteFile(DictionaryFile)
                End If
            Catch ex As Exception

            End Try

            If Not My.Computer.FileSystem.FileExists(DictionaryFile) Then
                NewFile = ""
                ' Joins the items with newlines and no trailing newline; items A, B and C give
                ' "A", CRLF, "B", CRLF, "C".
                For i As Integer = 0 To ListBox1.Items.Count - 1
                    If NewFile = "" Then
                        NewFile = ListBox1.Items.Item(i)
                    Else
                        NewFile = NewFile + (vbNewLine & ListBox1.Items.Item(i))
                    End If
                Next
                My.Computer.FileSystem.WriteAllText(DictionaryFile, NewFile, False)
            End If

            Try
                ' Without a Word editor the file is still written but is not registered with Word.
                ThisWord = CType(ThisItem.GetInspector.WordEditor, Word.Document)
            Catch ex As Exception

            End Try
            If Not ThisWord Is Nothing Then
                WordApp = ThisWord.Application
                MyDictionary = WordApp.CustomDictionaries.ActiveCustomDictionary

                Dim DictionaryName As String = ""
                Try
                    DictionaryName = MyDictionary.Name
                    If DictionaryName Is Nothing Then
                        DictionaryName = ""
                    End If
                Catch ex As Exception
                    DictionaryName = ""
                End Try
                ' The file becomes the active custom dictionary unless the active one's name
                ' already starts with "Ixrenia". An unreadable name counts as empty.
                If DictionaryName = "" Then
                    MyDictionary = WordApp.CustomDictionaries.Add(DictionaryFile)
                    WordApp.CustomDictionaries.ActiveCustomDictionary = MyDictionary
                Else
                    If Not DictionaryName.StartsWith("Ixrenia") Then
                        MyDictionary = WordApp.CustomDictionaries.Add(DictionaryFile)
                        WordApp.CustomDictionaries.ActiveCustomDictionary = MyDictionary
                    End If
                End If
            End If


        Catch ex As Exception
            ' Errors here are logged and reported under the name HasJxDictionary.
            MyDebug.HandleLogMsg("ERROR", "HasJxDictionary", ex.Message + vbNewLine + ex.StackTrace)
            MyDebug.HandleError(ex, "HasJxDictionary")
        Finally
            ' The dictionary, document and application wrappers are released whether or not
            ' registration ran.
            If Not MyDictionary Is Nothing Then
                Marshal.ReleaseComObject(MyDictionary)
            End If

            If Not ThisWord Is Nothing Then
                Marshal.ReleaseComObject(ThisWord)
            End If
            If Not WordApp Is Nothing Then
                Marshal.ReleaseComObject(WordApp)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when IsThisHTML() is true and an item is selected. The field is inserted and
    ''' recorded in m_MergedFields, and a row holding the current font controls' values is appended
    ''' to the grid's table. Inserting the same field twice therefore adds two rows. AcceptChanges
    ''' marks the new row as unchanged.
    ''' </summary>
    Private Sub ListBox1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
        Try
            If IsThisHTML() Then
                If ListBox1.SelectedItem Is Nothing Then
                    Exit Sub
                End If
                Dim strPlainText As String = ListBox1.SelectedItem.ToString
                InsertHTML(strPlainText, True)
                m_MergedFields.Add(strPlainText)

                Dim DT As DataTable = New DataTable
                DT = Me.UGFonts.DataSource
                Dim R As DataRow = DT.Rows.Add
                R.BeginEdit()
                R("TemplateID") = m_TemplateID
                R("MergeField") = strPlainText
                R("FontName") = Me.mfFont.Text
                R("FontSize") = Me.mfSize.Text
                ' FontColor stores the picked colour in its HTML form.
                R("FontColor") = Me.mfColor.ColorHtml.ToString
                R("Bold") = Me.mfBold.Checked
                R("Italic") = Me.mfItalic.Checked
                R("Strikeout") = Me.mfStrikeout.Checked
                R("Underline") = Me.mfUnderline.Checked
                R.EndEdit()
                DT.AcceptChanges()
            End If

        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "Add Merge field", ex.Message + vbNewLine + ex.StackTrace)
            MyDebug.HandleError(ex, "LoadMergeFields")
        End Try
    End Sub

    ''' <summary>
    ''' Strips the "Color [" and "]" wrapper from a Color.ToString() value and looks the name up.
    ''' The two alpha hex digits are dropped, so "Color [Red]" gives ARGB FFFF0000 and returns
    ''' "#FF0000". An unknown name yields ARGB 0, whose hex "0" is too short for Substring(2), so
    ''' the error is logged and "" is returned.
    ''' </summary>
    Private Function HexStringFromColor(ByVal Colore As String) As String
        Try
            Dim OriginalColor As Color = Color.FromName(Replace(Replace(Colore, "Color [", ""), "]", ""))
            Return "#" + OriginalColor.ToArgb.ToString("X").Substring(2)
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "HexStringFromColor", "Error in HexStringFromColor Colore=" + Colore + vbNewLine + ex.Message + vbNewLine + ex.StackTrace)
            MyDebug.HandleError(ex, "Converting Color")
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Sends one merged copy per row of DataGridView1's table. It returns True when sending
    ''' finished or was handed off, and False on an unresolved single recipient or an error. The
    ''' message is saved as an .oft template in the temp path, and MergeHelpers.SendThisEmail or
    ''' frmSendEmail uses it for each copy. Several rows without a NoThreads.txt marker go to
    ''' frmSendEmail; otherwise rows are sent one at a time here, with progress shown.
    ''' </summary>
    Private Function RunMerge()
        SetUseTNEFOff()
        HandleSecurityManager(True)
        Dim DS As DataSet = New DataSet
        Dim UserPropertyItem As Microsoft.Office.Interop.Outlook.UserProperty = Nothing
        Dim UserPropertyCol As Microsoft.Office.Interop.Outlook.UserProperties = Nothing
        Dim OnlyOneEmail As Boolean = False
        Dim EmailHandling = JxAddin.EmailHandling
        Dim oRecipients As Microsoft.Office.Interop.Outlook.Recipients = Nothing
        Dim oMailItem As Microsoft.Office.Interop.Outlook.MailItem = Nothing
        Dim oInspector As Microsoft.Office.Interop.Outlook._Inspector = Nothing
        Try
            Dim strFirstEmail As String = ""
            Dim DT As DataTable = DataGridView1.DataSource
            Dim RowCount As Integer = DT.Rows.Count
            If DT.Rows.Count = 1 Then
                OnlyOneEmail = True
                Dim Unresolved As Boolean = False
                Dim sAddress As String = ""
                Dim oRecips As Microsoft.Office.Interop.Outlook.Recipients = ThisItem.Recipients
                ' With one row, the message's own recipients must all resolve. The first
                ' unresolved name stops the merge with a message, and the security mode is
                ' switched off before returning.
                oRecips.ResolveAll()


                For ix As Integer = 1 To oRecips.Count
                    If Not oRecips.Item(ix).Resolved Then
                        strFirstEmail = oRecips.Item(ix).Name
                        Exit For
                    End If
                Next

                If Not oRecips Is Nothing Then
                    Marshal.ReleaseComObject(oRecips)
                End If
                If strFirstEmail = "" Then

                Else
                    MsgBox("The email address '" & strFirstEmail & "' is invalid and can not be resolved by Outlook." & vbCrLf & "Please correct it and try again...", vbExclamation, "Ixrenia Email")
                    HandleSecurityManager(False)
                    Return False
                End If
            Else
                ' With several rows, To, CC and BCC are cleared before the message is saved as the
                ' template.
                ThisItem.To = Nothing
                ThisItem.CC = Nothing
                ThisItem.BCC = Nothing

            End If

            UserPropertyCol = ThisItem.UserProperties
            If Not UserPropertyCol Is Nothing Then
                ' The WIP user property is deleted before saving, so the template is saved without
                ' it.
                If Not UserPropertyCol.Item("WIP") Is Nothing Then
                    UserPropertyItem = UserPropertyCol.Item("WIP")
                    UserPropertyItem.Delete()
                End If
            End If

            Dim OriginalEmailPath As String = CStr(GetTmpPath())
            Dim NoThreads As Boolean = False
            ' A NoThreads.txt file in the temp path makes this method send the rows itself, even
            ' when there are many.
            If My.Computer.FileSystem.FileExists(OriginalEmailPath + "\NoThreads.txt") Then
                NoThreads = True
            End If
            ' The template name is an underscore, a random number and the current time, with
            ' decimal points removed. Any file with the same name is deleted first.
            Dim NewEmailName As String = "_" + Replace(CStr(Rnd() * 100000) + Format(Now, "DDMMYYYYHmmss"), ".", "")
            OriginalEmailPath = OriginalEmailPath + "\" + NewEmailName + ".oft"
            If My.Computer.FileSystem.FileExists(OriginalEmailPath) Then
                My.Computer.FileSystem.DeleteFile(OriginalEmailPath)
            End If
            ThisItem.SaveAs(OriginalEmailPath, Microsoft.Office.Interop.Outlook.OlSaveAsType.olTemplate)


            ' Two inspection copies are written beside the template: the item saved in its default
            ' format as _Debug.oft, and m_MyDocument as _DebugHTMLBody.txt. This method does not
            ' delete either of them.
            Dim NewPath As String = Replace(OriginalEmailPath, ".oft", "_Debug.oft")
            If My.Computer.FileSystem.FileExists(NewPath) Then
                My.Computer.FileSystem.DeleteFile(NewPath)
            End If
            ThisItem.SaveAs(NewPath)

            NewPath = Replace(OriginalEmailPath, ".oft", "_DebugHTMLBody.txt")
            My.Computer.FileSystem.WriteAllText(NewPath, m_MyDocument, False)

            ' The progress maximum is the row count; each attempted row adds one step.
            Me.TSProgressBar.Maximum = RowCount
            Dim CountEmails As Integer = 0
            If Not OnlyOneEmail And Not NoThreads Then
                Dim frm As New frmSendEmail
                ' The security mode is switched off before the window opens. The window receives
                ' the table, body, format, font rows and template path. This method returns True
                ' without waiting for it or deleting the template, and the Finally block still
                ' runs.
                HandleSecurityManager(False)
                frmSendEmail.ps_olApp = olApp
                frm.m_DT = DT
                frm.m_MyDocument = m_MyDocument
                frm.m_ThisFormat = m_ThisFormat
                frm.m_DTMergeFields = DirectCast(Me.UGFonts.DataSource, DataTable)
                frm.m_EmailPath = OriginalEmailPath
                frm.Show()
                Return True
            End If
            Dim objMerge As MergeHelpers = New MergeHelpers
            Dim FileName As String = ""
            ' A failure on one row is logged and the loop moves on, so one bad recipient does not
            ' stop the rest. The status text still reports that the emails were sent.
            For Each dr As DataRow In DT.Rows
                Try
                    CountEmails = CountEmails + 1
                    MyDebug.HandleLogMsg("EVENT", "RunMerge", "Processing " + CountEmails.ToString + " of " + CStr(DT.Rows.Count))
                    Me.TSSStat.Text = "Processing " + CStr(CountEmails) + " of " + CStr(RowCount)
                    Me.TSProgressBar.Increment(1)
                    Me.StatusStrip1.Update()
                    objMerge.SendThisEmail(dr, m_MyDocument, olApp, m_conn, DirectCast(Me.UGFonts.DataSource, DataTable), OriginalEmailPath, OnlyOneEmail)
                Catch ex As Exception
                    MyDebug.HandleLogMsg("ERROR", "RunMerge", ex.Message + vbNewLine + ex.StackTrace)
                End Try
            Next
            Me.TSSStat.Text = "Your emails have been sent..."

            ' The template file is deleted only on this path, where this method sends the rows
            ' itself.
            If My.Computer.FileSystem.FileExists(OriginalEmailPath) Then
                My.Computer.FileSystem.DeleteFile(OriginalEmailPath)
            End If
            Return True

        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "RunMerge", ex.Message + vbNewLine + ex.StackTrace)
            MyDebug.HandleError(ex, "RunMerge")
            Return False
        Finally
            ' Each COM wrapper that was set is released repeatedly until its reference count
            ' reaches zero.
            If Not oMailItem Is Nothing Then
                Do
                Loop Until Marshal.ReleaseComObject(oMailItem) <= 0
            End If
            If Not oInspector Is Nothing Then
                Do
                Loop Until Marshal.ReleaseComObject(oInspector) <= 0
            End If
            If Not UserPropertyItem Is Nothing Then
                Do
                Loop Until Marshal.ReleaseComObject(UserPropertyItem) <= 0
            End If
            If Not UserPropertyCol Is Nothing Then
                Do
                Loop Until Marshal.ReleaseComObject(UserPropertyCol) <= 0
            End If

            If Not oRecipients Is Nothing Then
                Do
                Loop Until Marshal.ReleaseComObject(oRecipients) <= 0
            End If

            ' Runs on every exit path, including the early returns above.
            HandleSecurityManager(False)
            m_conn.Close()
            DS.Dispose()

        End Try
    End Function

#Region "BGW"

    'BGW
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        ' Runs on the worker thread; the value returned here becomes e.Result for the completed
        ' event.
        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
        e.Result = RunMergeOnBGW(worker, e)
    End Sub
    ''' <summary>
    ''' Expects e.Argument to be an object array holding an email ID string at index 0 and a
    ''' DataTable at index 1. Any other shape throws at these casts, before the Try.
    ''' </summary>
    Private Function RunMergeOnBGW(ByVal worker As BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim myInfo As Object() = DirectCast(e.Argument, Object())
        Dim MyEmailID As String = CStr(myInfo(0))
        Dim MyDT As DataTable = CType(myInfo(1), DataTable)

        Dim i As Integer = 0
        HandleSecurityManager(True)
        Try
            For Each dr As DataRow In MyDT.Rows
                i += 1


                Console.WriteLine("Email " + i.ToString)
            Next
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "RunMerge", ex.Message + vbNewLine + ex.StackTrace)
        Finally
            HandleSecurityManager(False)

        End Try

        ' The result is always Nothing, so e.Result carries no data.
        Return Nothing
    End Function


#End Region

End Class
