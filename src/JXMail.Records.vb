' Lets a user preview, send and save a mail merge from the Outlook item open in this form, with
' one merged body per recipient row in DataGridView1. HandleMerge turns preview on or off:
' StoreBody keeps the template in m_MyDocument, and HandleRecordMove writes the merged body of the
' chosen row into the item. The merge-and-send handler leaves preview, stores the template again
' and hands off to RunMerge. SaveTemplate writes the item to a temporary .oft file and uploads its
' bytes through a stored procedure. Work is bracketed by HandleSecurityManager(1) and (0), and the
' flags m_ImMerged and m_Click decide how grid selection events are handled.
Imports System.Data.SqlClient
Imports System.Security.AccessControl
Imports Microsoft.Win32
Imports AddinExpress.OL
Imports AddinExpress.MSO
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Runtime.InteropServices
Imports Infragistics.Win.UltraWinGrid

Partial Public Class JXMail
    Inherits AddinExpress.OL.ADXOlForm

    ''' <summary>
    ''' Returns the path of a fresh, empty TemplatesTempFolder under the folder-watcher directory,
    ''' with no trailing backslash, or an empty string on any error. For example, "X\" is trimmed to
    ''' "X" and the result is "X\TemplatesTempFolder". Any earlier folder is deleted with all its
    ''' contents, so each call drops files left by a previous save.
    ''' </summary>
    Private Function GetTmpPath()
        Dim TmpPath As String

        Try
            Dim SFO As String = JxAddin.FolderWatcherName
            ' The trailing separator is removed first so that the "\TemplatesTempFolder" joins
            ' below never produce a doubled backslash.
            If SFO.EndsWith("\") Then
                SFO = SFO.Substring(0, SFO.Length - 1)
            End If

            If My.Computer.FileSystem.DirectoryExists(SFO & "\TemplatesTempFolder") Then
                My.Computer.FileSystem.DeleteDirectory(SFO & "\TemplatesTempFolder", FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If

            If Not My.Computer.FileSystem.DirectoryExists(SFO & "\TemplatesTempFolder") Then
                ' CreateDirectory is given a relative name, so the process-wide current directory
                ' is changed to the parent first. That change stays in effect after this method
                ' returns.
                My.Computer.FileSystem.CurrentDirectory = SFO
                My.Computer.FileSystem.CreateDirectory("TemplatesTempFolder")
            End If

            SFO = SFO & "\TemplatesTempFolder"
            TmpPath = SFO

        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "GetTmpPath", ex.Message & vbCrLf & ex.StackTrace)
            MyDebug.HandleError(ex, "GetTmpPath")
            TmpPath = ""
        End Try

        Return TmpPath
    End Function

    Private Function GetMergeData(ByVal sql As String, ByVal ClientID As Long)
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        If sql = "" Then
            GetMergeData = ds
            Exit Function
        End If

        Try
            ' Uses the form's shared connection and leaves it open for later calls. A failed open
            ' is only logged, so the command below then fails and is logged with the procedure,
            ' client and column list.
            If m_conn.State <> ConnectionState.Open Then m_conn.Open()

        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "Can Not Connect To Database", "GetMergeData")
            MyDebug.HandleError(ex, "GetMergeData")
        End Try


        Try
            Dim comm As New SqlCommand("proc_spEmailMergeData", m_conn)
            comm.CommandType = CommandType.StoredProcedure
            comm.Parameters.AddWithValue("@ClientID", ClientID)
            comm.Parameters.AddWithValue("@ColumnList", sql)
            da.SelectCommand = comm
            da.Fill(ds)

            GetMergeData = ds

        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "GetMergeData", "SP = proc_spEmailMergeData ClientID=" & ClientID.ToString & " ColumnList=" & sql)
            MyDebug.HandleError(ex, "GetMergeData")
            GetMergeData = ds
        Finally
            da.Dispose()
            ds.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Fetched from the inspector each time it is read, not cached. Any failure, such as a current
    ''' item that is not a MailItem, yields Nothing, so callers that use its members then throw into
    ''' their own handlers.
    ''' </summary>
    Public ReadOnly Property ThisItem() As Outlook.MailItem
        Get
            Try
                ThisItem = CType(InspectorObj, Outlook.Inspector).CurrentItem
            Catch ex As Exception
                ThisItem = Nothing
            End Try
        End Get
    End Property

    Public Sub SetUseTNEFOff()
    End Sub

    ''' <summary>
    ''' Enables or disables the navigation controls and blanks the counter. HandleRecordMove later
    ''' sets the individual enabled states and the counter text again.
    ''' </summary>
    Private Sub HandleButtons(ByVal OnOff As Boolean)
        TSFirst.Enabled = OnOff
        TSLast.Enabled = OnOff
        TSNext.Enabled = OnOff
        TSPrev.Enabled = OnOff
        TSCounter.Enabled = OnOff
        TSCounter.Text = ""
    End Sub

    ''' <summary>
    ''' Moves the preview to one record and merges it into the open item. The command is "First",
    ''' "Last", "Prev", "Next" or a 1-based record number as text, which is what the grid selection
    ''' handler passes.
    ''' </summary>
    Private Sub HandleRecordMove(ByVal cmd As String)
        HandleSecurityManager(1)

        Dim MergeData As New DataTable
        ' The font grid's table is passed to BuildBody with each record.
        MergeData = UGFonts.DataSource
        Dim MR As New MergeHelpers

        Try
            ' m_Click stays set while the grid row is selected below, so the SelectionChanged
            ' event that this raises does not call back into this method.
            m_Click = True
            Select Case cmd
                Case "First"
                    m_CurrentRecord = 1
                Case "Last"
                    m_CurrentRecord = m_RecordCount
                Case "Prev"
                    m_CurrentRecord -= 1
                Case "Next"
                    m_CurrentRecord += 1
                Case Else
                    ' A numeric command selects that record directly. For example, clicking grid
                    ' row index 2 arrives as 3, and row index 2 is used below.
                    m_CurrentRecord = cmd
            End Select

            ' With record 1 of 5, First and Prev are disabled, Next and Last are enabled, and the
            ' counter reads "1 of 5".
            TSFirst.Enabled = (m_CurrentRecord > 1)
            TSLast.Enabled = (m_CurrentRecord < m_RecordCount)
            TSNext.Enabled = (m_CurrentRecord < m_RecordCount)
            TSPrev.Enabled = (m_CurrentRecord > 1)
            TSCounter.Text = m_CurrentRecord & " of " & m_RecordCount
            DataGridView1.Rows(m_CurrentRecord - 1).Selected = True

            Dim IsHTML As Boolean = False
            If m_ThisFormat = "HTML" Then IsHTML = True

            ' The merged body is built from the stored template m_MyDocument and the row's ID
            ' cell. It is always assigned to HTMLBody, and IsHTML tells BuildBody which format the
            ' template is in.
            ThisItem.HTMLBody = MR.BuildBody(DataGridView1.Rows(m_CurrentRecord - 1).Cells("ID").Value, m_MyDocument, m_conn, MergeData, IsHTML)

            Try
                ' Addresses are swapped per record only when the merge has more than one recipient
                ' row. Appending "" turns the CC and BCC cell values into strings.
                If m_RecipCount > 1 Then
                    ThisItem.To = DataGridView1.Rows(m_CurrentRecord - 1).Cells("To").Value
                    ThisItem.CC = DataGridView1.Rows(m_CurrentRecord - 1).Cells("CC").Value & ""
                    ThisItem.BCC = DataGridView1.Rows(m_CurrentRecord - 1).Cells("BCC").Value & ""
                End If
            Catch ex As Exception
                MyDebug.HandleLogMsg("ERROR", "HandleRecordMove ThisItem Recips", "Command = " & cmd & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            End Try

            m_Click = False
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "HandleRecordMove", "Command = " & cmd & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            MyDebug.HandleError(ex, "HandleRecordMove")
        Finally
            HandleSecurityManager(0)
        End Try

    End Sub

    ''' <summary>
    ''' Tries to resolve every recipient on the item, using 1-based COM indexes, and collects each
    ''' failure on its own line. Any unresolved address shows one message and returns False. An
    ''' exception also returns False, without a message.
    ''' </summary>
    Private Function ResolveRecipients() As Boolean
        Dim ThisRecips As Outlook.Recipients = Nothing
        Dim BadAddress As String = ""

        Try

            ThisRecips = ThisItem.Recipients
            Dim r As Integer
            For r = 1 To ThisRecips.Count
                If Not ThisRecips.Item(r).Resolve Then
                    BadAddress &= vbCrLf & ThisRecips.Item(r).AddressEntry.Address.ToString
                End If
            Next

            If BadAddress <> "" Then
                MsgBox("Outlook was unable to resolve the following email addresses:" & BadAddress & vbCrLf & vbCrLf & _
                        "Please check that these are valid email addresses and try again.", vbInformation, "Ixrenia Email")
                Return False
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Adds the row's To, cc and Bcc addresses to olItem. The loop value c (1, 2, 3) is used
    ''' directly as the Outlook recipient type, which matches To, CC and BCC. Each field is split on
    ''' ";". Returns True when all three fields are processed and False after a logged exception.
    ''' </summary>
    Private Function HandleRecipients(ByVal DR As DataRow, ByRef olItem As Outlook.MailItem)
        Dim ThisRecips As Outlook.Recipients = Nothing
        Dim ThisAddress As String = ""
        Dim ThisClient As String = DR("ClientName")

        Dim AddType As String = ""

        Try
            ThisRecips = olItem.Recipients
            Dim c As Integer
            For c = 1 To 3

                If c = 1 Then
                    ThisAddress = DR("To").ToString
                    AddType = "To"
                ElseIf c = 2 Then
                    ThisAddress = DR("cc").ToString
                    AddType = "CC"
                Else
                    ThisAddress = DR("Bcc").ToString
                    AddType = "Bcc"
                End If

                Dim Addresses As String() = ThisAddress.Split(";")
                For Each iFAddress As String In Addresses
                    Dim IsValid As Boolean = False
                    ' An empty piece ends the whole field, not just that piece. For example,
                    ' "a;;b" adds only "a", and a trailing ";" simply stops the loop.
                    If iFAddress = "" Then Exit For
                    Do While Not IsValid
                        ' An address is added and then resolved. If it fails, it is removed again
                        ' before the fix dialog opens, so the item never keeps an unresolved
                        ' entry.
                        ThisRecips.Add(iFAddress).Type = c
                        IsValid = ThisRecips.Item(iFAddress).Resolve
                        If Not IsValid Then
                            ThisRecips.Item(iFAddress).Delete()

                            Dim FAddress As New frmFixAddress
                            FAddress.SetType = AddType
                            FAddress.ClientName = ThisClient
                            FAddress.EmailAdd = iFAddress
                            Select Case FAddress.ShowDialog
                                ' Abort leaves the address unchanged and IsValid False, so the
                                ' loop adds the same address again and shows the dialog once more.
                                Case Windows.Forms.DialogResult.Abort

                                Case Windows.Forms.DialogResult.Ignore
                                    ' Ignore ends the loop with the failed address already
                                    ' deleted, so that address is dropped from the item.
                                    IsValid = True
                                Case Windows.Forms.DialogResult.Retry
                                    ' Retry takes the edited address from the dialog, and the next
                                    ' pass adds and resolves it.
                                    iFAddress = FAddress.EmailAdd
                            End Select
                            FAddress.Close()
                        End If
                    Loop
                Next

            Next c

            Return True

        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "DataGridView1_SelectionChanged", ex.Message & vbCrLf & ex.StackTrace)
            MyDebug.HandleError(ex, "SelectionChanged")
            Return False

        Finally
            ' Only the Recipients collection is released here. olItem belongs to the caller.
            If ThisRecips IsNot Nothing Then
                Marshal.ReleaseComObject(ThisRecips)
            End If
        End Try

    End Function

#Region "Buttons Built In"
    ''' <summary>
    ''' Lets a click on a grid row drive the preview. It acts only while merged and when the change
    ''' did not come from HandleRecordMove itself.
    ''' </summary>
    Private Sub DataGridView1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DataGridView1.SelectionChanged
        Try
            If m_ImMerged And Not m_Click Then
                If DataGridView1.CurrentRow IsNot Nothing Then
                    HandleRecordMove(DataGridView1.CurrentRow.Index + 1)
                End If
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "DataGridView1_SelectionChanged", ex.Message & vbCrLf & ex.StackTrace)
            MyDebug.HandleError(ex, "SelectionChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Captures the template in the item's current format so that HandleMerge can put it back after
    ''' the merged preview has overwritten the body.
    ''' </summary>
    Private Sub StoreBody()
        If m_ThisFormat = "HTML" Then
            m_MyDocument = ThisItem.HTMLBody
        Else
            m_MyDocument = ThisItem.Body
        End If
    End Sub

    ''' <summary>
    ''' Toggles between the merged preview and the template. Turning the preview on stores the body,
    ''' locks editing controls and shows record 1. Turning it off restores the body, HTML or plain,
    ''' and, with several recipients, clears the addresses.
    ''' </summary>
    Private Sub HandleMerge()
        HandleSecurityManager(1)

        Try
            If m_HasReicpients Then
                m_CurrentRecord = 1
                ' The record count comes from the grid rows, and UGFontUpdate runs before either
                ' branch.
                m_RecordCount = DataGridView1.RowCount
                UGFontUpdate()

                If m_ImMerged Then
                    m_ImMerged = False
                    HandleButtons(False)
                    If m_RecipCount > 1 Then
                        ThisItem.To = ""
                        ThisItem.CC = ""
                        ThisItem.BCC = ""
                    End If

                    If m_ThisFormat = "HTML" Then
                        ThisItem.HTMLBody = m_MyDocument
                    Else
                        ThisItem.Body = m_MyDocument
                    End If

                    TSMerge.Checked = m_ImMerged
                    TSMergeAndSend.Checked = False
                    TSMergeAndSend.Enabled = True

                    ToolStripSplitButton1.Enabled = True
                    TabControl1.Enabled = True
                    ToolStripButton1.Enabled = True
                    ToolStripButton2.Enabled = True


                Else
                    ' Spelling and grammar marks are cleared before StoreBody, so the stored
                    ' template is captured without them.
                    Me.ClearSpellAndGrammar()
                    m_ImMerged = True
                    TSMerge.Checked = m_ImMerged
                    HandleButtons(True)
                    StoreBody()
                    TSMergeAndSend.Enabled = False

                    ToolStripSplitButton1.Enabled = False
                    TabControl1.Enabled = False
                    ToolStripButton1.Enabled = False
                    ToolStripButton2.Enabled = False

                    HandleRecordMove("First")
                End If

            Else
                ' Reached when m_HasReicpients is False, so neither mode is changed.
                MsgBox("No Reicpients To Merge", vbInformation, "Ixrenia Email Merge")
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "HandleMerge", ex.Message & vbCrLf & ex.StackTrace)
            MyDebug.HandleError(ex, "HandleMerge")
            HandleSecurityManager(0)
        End Try

    End Sub

    ''' <summary>
    ''' Refuses to start the preview while the HTML body still holds spelling or grammar markup.
    ''' </summary>
    Private Sub TSMerge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSMerge.Click
        If Me.StopForGrammarAndSpellingTags() Then
            MessageBox.Show("Your email contains grammar and/or spelling errors!" _
                              & vbCrLf & _
                            "Grammar and spelling error can cause the merge to fail." & vbCrLf & _
                            "Please correct and try again...", "Ixrenia Global Email", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)

        Else
            HandleMerge()
        End If
    End Sub

    Private Sub TSLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSLast.Click
        HandleRecordMove("Last")
    End Sub

    Private Sub TSNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSNext.Click
        HandleRecordMove("Next")
    End Sub

    Private Sub TSPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSPrev.Click
        HandleRecordMove("Prev")
    End Sub

    Private Sub TSFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSFirst.Click
        HandleRecordMove("First")
    End Sub

    ''' <summary>
    ''' Reads the Outlook spelling option for the running Outlook version. The major version is the
    ''' text before the first dot, so "16.0.x" gives "16". A "Check" value of "1" sets
    ''' SpellCheckBeforeSending and runs DoSpellCheck. Any other result, including an unlisted
    ''' version, clears the spelling and grammar marks instead.
    ''' </summary>
    Private Sub SpellCheck()

        Dim n As String
        n = olApp.Version.Substring(0, olApp.Version.IndexOf("."))
        Dim ThisValue As String = ""
        Dim RegPath As String = ""

        Try
            Select Case n
                Case "9"
                    RegPath = "HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\Spelling"
                Case "10"
                    RegPath = "HKEY_CURRENT_USER\Software\Microsoft\Office\10.0\Outlook\Options\Spelling"
                Case "11"
                    RegPath = "HKEY_CURRENT_USER\Software\Microsoft\Office\11.0\Outlook\Options\Spelling"
                Case "12"
                    RegPath = "HKEY_CURRENT_USER\Software\Microsoft\Office\12.0\Outlook\Options\Spelling"
                Case "14"
                    RegPath = "HKEY_CURRENT_USER\Software\Microsoft\Office\14.0\Outlook\Options\Spelling"
                Case "15"
                    RegPath = "HKEY_CURRENT_USER\Software\Microsoft\Office\15.0\Outlook\Options\Spelling"
                Case "16"
                    RegPath = "HKEY_CURRENT_USER\Software\Microsoft\Office\16.0\Outlook\Options\Spelling"
            End Select

            If RegPath <> "" Then
                Try
                    ' A missing value returns the default "". Errors from the read are swallowed,
                    ' which leaves ThisValue empty and leads to the clear branch.
                    ThisValue = My.Computer.Registry.GetValue(RegPath, "Check", "")
                Catch ex As Exception
                End Try
            End If

            If ThisValue = "1" Then
                SpellCheckBeforeSending = True
                DoSpellCheck()
                Exit Sub
            End If

            ClearSpellAndGrammar()

            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the lower-cased HTML body contains a span with class grame or spelle.
    ''' Plain-text items and any exception return False.
    ''' </summary>
    Private Function StopForGrammarAndSpellingTags() As Boolean
        Dim LetsStop As Boolean = False
        Try

            If m_ThisFormat = "HTML" Then
                Dim StringBody As String = ThisItem.HTMLBody
                If (StringBody.ToLower.Contains("[[<span class=grame>")) Or _
                   (StringBody.ToLower.Contains("<span class=grame>")) Then
                    LetsStop = True
                ElseIf (StringBody.ToLower.Contains("[[<span class=spelle>")) Or _
                       (StringBody.ToLower.Contains("<span class=spelle>")) Then
                    LetsStop = True
                End If
            End If

        Catch ex As Exception

        End Try

        Return LetsStop
    End Function

    ''' <summary>
    ''' Finishes the merge and sends it. The template is stored with preview off, RunMerge runs with
    ''' the controls locked, and on success the draft is closed without saving.
    ''' </summary>
    Private Sub TSMergeAndSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSMergeAndSend.Click
        ' While another merge is running, only a single-row merge may proceed. Any larger merge is
        ' refused.
        If JxAddin.EmailMergeRunning = True Then
            Dim recipientsTable As DataTable = DataGridView1.DataSource
            Dim RowCount As Integer = recipientsTable.Rows.Count
            If recipientsTable.Rows.Count > 1 Then
                MessageBox.Show("You can only run 1 Mail Merge at a time." & vbCrLf & "Please try again when your current Mail Merge has completed.", _
                    "Ixrenia Global Email", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        End If

        If Me.StopForGrammarAndSpellingTags() Then
            MessageBox.Show("Your email contains grammar and/or spelling errors!" _
                                      & vbCrLf & _
                                    "Grammar and spelling error can cause the merge to fail." & vbCrLf & _
                                    "Please correct and try again...", "Ixrenia Global Email", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' Runs after the markup check, so only a body without grammar or spelling spans reaches
        ' the Outlook spelling option.
        SpellCheck()

        Dim WordApp As Microsoft.Office.Interop.Word.Application = Nothing
        Dim WordDoc As Microsoft.Office.Interop.Word.Document = Nothing
        Dim Inspector As Outlook.Inspector = Nothing
        Dim nsOutlook As Outlook._NameSpace = Nothing
        Dim OutItem As Outlook._MailItem = Nothing

        Try
            HandleSecurityManager(1)
            ' A template ID of -1 offers a save first.
            If m_TemplateID = -1 Then
                If MessageBox.Show("Would you like to save this as an email template?", "Ixrenia", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    SaveAs()
                End If
            End If
            ' Lets the prompt and any save dialog finish repainting before the controls are
            ' locked.
            System.Windows.Forms.Application.DoEvents()

            If m_HasReicpients Then
                If m_ImMerged Then
                    ' HandleMerge toggles, so calling it while merged turns the preview off and
                    ' restores the template before StoreBody captures it.
                    HandleMerge()
                End If

                Cursor.Current = Cursors.WaitCursor
                StoreBody()

                HandleButtons(False)
                TabControl1.Enabled = False
                TS.Enabled = False

                Dim SendSuccess As Boolean = RunMerge()

                HandleButtons(True)
                TabControl1.Enabled = True
                TS.Enabled = True
                Cursor.Current = Cursors.Default

                If SendSuccess Then
                    ' The draft's EntryID is stored on JxAddin only when it has one, before the
                    ' item is discarded.
                    If ThisItem.EntryID IsNot Nothing Then
                        JxAddin.DraftEmailEntryID = ThisItem.EntryID
                    End If
                    ThisItem.Close(Outlook.OlInspectorClose.olDiscard)
                End If

            Else
                MsgBox("No Recipients To Merge", vbInformation, "Ixrenia Email Merge")
            End If

            ' Runs whether or not there were recipients, and is followed by the WM_MYMESSAGES11
            ' message sent through the add-in module.
            SaveFonts()

            ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES11, IntPtr.Zero, IntPtr.Zero)

        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "MergeAndSend", ex.Message & vbCrLf & ex.StackTrace)
            MyDebug.HandleError(ex, "MergeAndSend")

        Finally
            If WordApp IsNot Nothing Then Marshal.ReleaseComObject(WordApp)
            If WordDoc IsNot Nothing Then Marshal.ReleaseComObject(WordDoc)
            If Inspector IsNot Nothing Then Marshal.ReleaseComObject(Inspector)
            If OutItem IsNot Nothing Then Marshal.ReleaseComObject(OutItem)
            If nsOutlook IsNot Nothing Then Marshal.ReleaseComObject(nsOutlook)

            HandleSecurityManager(0)
        End Try

    End Sub

#End Region

#Region "Save As Code"
    ''' <summary>
    ''' Saves the current item as an .oft template, reads the file into bytes and stores them with
    ''' the template's metadata through proc_EmailTemplateSave. It then saves each font row and
    ''' removes the temporary file.
    ''' </summary>
    Private Sub SaveTemplate()
        ' Code to save email template
        Dim MyConn As SqlConnection = New SqlConnection(JxAddin.ConnectionString)
        Dim MyComm As SqlCommand = Nothing

        HandleSecurityManager(1)
        Try
            Dim NewFile As String = GetTmpPath()
            If NewFile.EndsWith("\") Then NewFile = NewFile.Substring(0, NewFile.Length - 1)
            ' The file is named after the template ID, so a template with ID 12 is written as
            ' "12.oft" in the fresh temporary folder.
            NewFile = NewFile & "\" & m_TemplateID & ".oft"

            If My.Computer.FileSystem.FileExists(NewFile) Then
                My.Computer.FileSystem.DeleteFile(NewFile)
            End If

            ' The To and CC values are held in the locals CC and BCC. Both fields are blanked so
            ' the saved template carries no addresses, then restored right after the save.
            Dim CC As String = ThisItem.To
            Dim BCC As String = ThisItem.CC
            ThisItem.To = ""
            ThisItem.CC = ""

            Me.ClearSpellAndGrammar()
            ' olTemplate writes an .oft file.
            ThisItem.SaveAs(NewFile, Outlook.OlSaveAsType.olTemplate)
            ThisItem.To = CC
            ThisItem.CC = BCC

            Dim newFileStrm As New System.IO.FileStream(NewFile, IO.FileMode.OpenOrCreate, IO.FileAccess.Read)
            ' VB array bounds are inclusive, so Length - 1 sizes the buffer to exactly the file's
            ' byte count.
            Dim ImageByte(newFileStrm.Length - 1) As Byte
            newFileStrm.Read(ImageByte, 0, Convert.ToInt32(newFileStrm.Length))
            newFileStrm.Close()
            newFileStrm.Dispose()

            MyConn.Open()
            MyComm = New SqlCommand("proc_EmailTemplateSave", MyConn)
            Dim ReturnValue As SqlParameter = New SqlParameter("@Retval", SqlDbType.Int)
            ReturnValue.Direction = ParameterDirection.ReturnValue
            MyComm.Parameters.Add(ReturnValue)

            MyComm.Parameters.AddWithValue("@TemplateID", m_TemplateID)
            MyComm.Parameters.AddWithValue("@OrigTemplateID", m_OrigTemplateID)
            MyComm.Parameters.AddWithValue("@Category", m_Category)
            MyComm.Parameters.AddWithValue("@SavedAs", m_SavedAs)
            MyComm.Parameters.AddWithValue("@Template", ImageByte)
            MyComm.Parameters.AddWithValue("@GUID", m_ThisGUID)
            MyComm.CommandType = CommandType.StoredProcedure

            MyComm.ExecuteNonQuery()

            ' The procedure's return value becomes the template ID. For example, a template saved
            ' with ID -1 takes whichever ID the procedure returns, and later saves and font rows
            ' use that ID.
            If ReturnValue.Value <> m_TemplateID Then
                m_TemplateID = ReturnValue.Value
            End If

            Dim dtfonts As DataTable = UGFonts.DataSource

            Dim c As Integer
            ' IUUGFont is called once for each row index of the font grid, from 0 to Count - 1,
            ' after the template ID has been settled.
            For c = 0 To UGFonts.Rows.Count - 1
                IUUGFont(c)
            Next

            If My.Computer.FileSystem.FileExists(NewFile) Then
                My.Computer.FileSystem.DeleteFile(NewFile)
            End If
            ULTemplateName.Text = m_SavedAs & " - Email Template"

            Me.SaveFonts()
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "MergeAndSend", ex.Message & vbCrLf & ex.StackTrace)
            MyDebug.HandleError(ex, "MergeAndSend")
        Finally
            If MyComm IsNot Nothing Then MyComm.Dispose()
            MyConn.Close()
            MyConn.Dispose()
            HandleSecurityManager(0)
        End Try

    End Sub
#End Region

End Class
