' Shows add-in diagnostics on a support form. LoadGrid fills the first grid from debug.xml in the
' watch folder, fills the other grids from local database tables for every provider but one, and
' updates the status labels. The Load event calls LoadGrid and then setText, and the toolbar
' button calls LoadGrid again. Selecting a row in the first grid copies its fields into the text
' box. Menu items set Debug to YES in the configuration XML, open the install folder or the watch
' folder, or flip the 64-bit flag and close the form.
Imports Infragistics.Win.UltraWinGrid
Imports System.Security.Cryptography
Imports System.IO.File
Imports System.Threading
Imports Microsoft.Office.Interop
Imports PrivoRio.AddinModule

Partial Public Class frmAdvanced
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The first grid's caption takes one of three messages: the watch folder is missing, debug.xml
    ''' is missing, or the number of records loaded. The folder name is joined to the file name with
    ''' a backslash here.
    ''' </summary>
    Private Sub LoadGrid()
        Dim dtDebug As New DataTable
        Dim s_FolderWatcher As String = AddinModule.s_FolderWatcherName
        Dim s_GridText As String = ""
        If Not My.Computer.FileSystem.DirectoryExists(s_FolderWatcher) Then
            s_GridText = "The Watch Folder '" & s_FolderWatcher & "'Does Not Exists."
        Else
            If Not My.Computer.FileSystem.FileExists(s_FolderWatcher & "\debug.xml") Then
                s_GridText = "No Error List Available To View."
            Else
                ' DataTable.ReadXml does not infer a schema, so debug.xml must carry one. Nothing
                ' catches errors here, so a read failure propagates to the caller.
                dtDebug.ReadXml(s_FolderWatcher & "\debug.xml")
                UltraGrid1.DataSource = dtDebug
                ' The bound table must have a TimeStamp column or this lookup throws. The format
                ' adds hundredths of a second after a colon.
                UltraGrid1.DisplayLayout.Bands(0).Columns("TimeStamp").Format = "M/d/yyyy HH:mm:ss:ff"
                ' The count is read from the grid after binding, so it matches the rows in the
                ' file.
                s_GridText = "Found " + UltraGrid1.Rows.Count.ToString + " Records"
            End If
        End If
        ' The caption is made visible in all three cases, so the message shows even when nothing
        ' was bound.
        UltraGrid1.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.True
        UltraGrid1.Text = s_GridText

        ' Local tables, endpoint labels and database version are only filled in when the provider
        ' is not "Ixrenia". Otherwise those grids and labels keep their earlier contents.
        If AddinModule.DataProvider.GetProviderName <> "Ixrenia" Then
            ' Each query runs with no parameters, and each whole DataSet is bound to its own grid.
            Dim cn As New SQLCompact
            Dim strQuery As String

            strQuery = "Select * From tblSMTPLookup"
            Dim dsSMTPLookup As System.Data.DataSet = cn.GetDataSet(strQuery, Nothing)
            Me.UltraGrid3.DataSource = dsSMTPLookup

            strQuery = "Select * from tblHandleEmailMoves"
            Dim dsHandleEmailMoves As System.Data.DataSet = cn.GetDataSet(strQuery, Nothing)
            Me.UltraGrid4.DataSource = dsHandleEmailMoves
            ' Tables(0) assumes the query returned at least one table.
            Me.lblMoveEmailCount.Text = "Total Records: " & dsHandleEmailMoves.Tables(0).Rows.Count.ToString


            strQuery = "Select * from tblOptions"
            Dim dsOptions As System.Data.DataSet = cn.GetDataSet(strQuery, Nothing)
            Me.UltraGrid5.DataSource = dsOptions

            Me.lblEndpoint.Text = "Endpoint: " & s_WCFEndpoint
            Me.lblUrlBase.Text = "View URL: " & s_UrlBase
            Me.lblEndpoint1.Text = "Duplex Endpoint: " & s_WCFDuplexEndpoint

            strQuery = "Select * from tblCorrespondenceWizardSkipStream"
            Dim dsCorrespondenceWizardSkipStream As System.Data.DataSet = cn.GetDataSet(strQuery, Nothing)
            Me.UltraGrid6.DataSource = dsCorrespondenceWizardSkipStream

            strQuery = "Select * from tblRehandleEmail"
            Dim dsRehandleEmail As System.Data.DataSet = cn.GetDataSet(strQuery, Nothing)
            Me.UltraGrid7.DataSource = dsRehandleEmail

            strQuery = "Select version from tblVersion"
            Dim ds As System.Data.DataSet = cn.GetDataSet(strQuery, Nothing)
            ' Shows the first column of the first row, or "?" when the query returned no table or
            ' no rows.
            If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then Me.lbldatabaseVersion.Text = "Local Database Version: " & ds.Tables(0).Rows(0)(0) Else Me.lbldatabaseVersion.Text = "Local Database Version: ?"
        End If

        ' These three labels are refreshed on every call, whatever the provider.
        Me.lblCurrentProfile.Text = "Current Profile: " & AddinExpress.MSO.ADXAddinModule.CurrentInstance.OutlookProfileName
        Me.Label8.Text = "Provider Stats: " & AddinModule.s_AddinDataProviderStatus.ToString
        Me.Label9.Text = "Init Complete: " & AddinModule.s_InitIsComplete.ToString


    End Sub

    Private Sub frmAdvanced_Load(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles MyBase.Load

        ' The grids and labels are filled first, then the title and test menu text are set from
        ' the bitness flag.
        LoadGrid()
        setText()
    End Sub


    ''' <summary>
    ''' Exits when no row is active. Otherwise it builds four label-and-tab lines from the
    ''' TimeStamp, Event, From and Message cells. Shorter labels get a second tab so the values line
    ''' up.
    ''' </summary>
    Private Sub UltraGrid1_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange

        Dim str As String

        If UltraGrid1.ActiveRow Is Nothing Then Exit Sub
        str = "TimeStamp: " & vbTab & UltraGrid1.ActiveRow.Cells("TimeStamp").Text & vbNewLine
        str = str & "Event: " & vbTab & vbTab & UltraGrid1.ActiveRow.Cells("Event").Text & vbNewLine
        str = str & "From: " & vbTab & vbTab & UltraGrid1.ActiveRow.Cells("From").Text & vbNewLine
        str = str & "Message: " & vbTab & vbTab & UltraGrid1.ActiveRow.Cells("Message").Text & vbNewLine

        Me.TextBox1.Text = str

    End Sub

    Private Sub ReadQuesToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReadQuesToolStripMenuItem.Click
        Dim SourceFileName As String = AddinModule.s_FolderWatcherName & "Configuration.xml"
        Dim sourceXmlDS As New DataSet

        Try
            If My.Computer.FileSystem.FileExists(SourceFileName) Then

                Dim i As Integer
                ' Tries the read up to 11 times, for i from 0 to 10, waiting 100 ms after each
                ' failure. After the eleventh failure it shows the error and leaves without
                ' writing anything.
                For i = 0 To 10
                    Try
                        sourceXmlDS.ReadXml(SourceFileName)
                        Exit For
                    Catch ex As Exception
                        Thread.Sleep(100)
                        If i = 10 Then 'Error checking. Protects against possibly opening file in Excel and such things. 
                            MsgBox("Failed to open the configuration file: " & SourceFileName & vbNewLine & ex.Message)
                            Exit Sub
                        End If
                    End Try
                Next

            End If
            ' If the file was absent, the loop above is skipped and the DataSet has no tables.
            ' Tables(0) then throws, and the outer Catch reports "Error setting Debug".
            Dim drs() As DataRow = sourceXmlDS.Tables(0).Select("[VaribleName] = 'Debug'")
            ' Only the first row whose VaribleName is Debug is changed. With no match nothing is
            ' edited, but the file is still rewritten and the flag is still set.
            For Each dr As DataRow In drs
                dr.BeginEdit()
                dr("Value") = "YES"
                dr.EndEdit()
                Exit For
            Next

            ' Writes to Configuration.tmp in the same folder and then renames it. The original is
            ' deleted after the write so that the rename target name is free.
            Dim TempFile As String = SourceFileName.Replace(".xml", ".tmp")
            ' WriteSchema stores the schema in the file, so later reads rebuild the same columns
            ' and types.
            sourceXmlDS.WriteXml(TempFile, XmlWriteMode.WriteSchema)
            My.Computer.FileSystem.DeleteFile(SourceFileName)
            ' The current directory is set to the folder part of the temp path, so the bare file
            ' names passed to RenameFile resolve there.
            My.Computer.FileSystem.CurrentDirectory = TempFile.Substring(0, TempFile.LastIndexOf("\"))
            My.Computer.FileSystem.RenameFile("Configuration.tmp", "Configuration.xml")
            ' The in-memory flag changes only after the file was written and renamed. A failure in
            ' any earlier step leaves it unchanged.
            AddinModule.s_Debug = "YES"
            MsgBox("Debug is on and will remain on until the next time Ixrenia is opened.")

        Catch ex As Exception
            MsgBox("Error setting Debug." & vbNewLine & ex.Message)
        End Try


    End Sub

    Private Sub GetItemByIDToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GetItemByIDToolStripMenuItem.Click
        ' CodeBase is a file URI. Removing the DLL name leaves the install folder, which the shell
        ' opens. Strings.Replace compares case-sensitively by default, so the file name must match
        ' "PrivoRio.DLL" exactly.
        System.Diagnostics.Process.Start(Microsoft.VisualBasic.Strings.Replace(System.Reflection.Assembly.GetExecutingAssembly().CodeBase, "PrivoRio.DLL", ""))

    End Sub

    Private Sub ViewCommonFolderToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ViewCommonFolderToolStripMenuItem.Click
        ' The shell opens the watch folder path as it is stored, with no check that it exists.
        Process.Start(AddinModule.s_FolderWatcherName)
    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        LoadGrid()
    End Sub

    ''' <summary>
    ''' The title names the current bitness. The test menu item names the opposite mode, which its
    ''' click handler switches to.
    ''' </summary>
    Private Sub setText()
        If AddinModule.Is64BitOutlook Then
            Me.Text = "Addin Support (64 bit)"
            Me.TestOfflineToolStripMenuItem.Text = "Test 32 bit calls"
        Else
            Me.Text = "Addin Support (32 bit)"
            Me.TestOfflineToolStripMenuItem.Text = "Test 64 bit calls (Outlook 2010)"
        End If
    End Sub

    Private Sub TestOfflineToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TestOfflineToolStripMenuItem.Click
        ' Flips the flag, then closes the form. The title and menu text next show the new mode
        ' only when the form loads again.
        AddinModule.Is64BitOutlook = Not AddinModule.Is64BitOutlook
        Me.Close()
    End Sub

    Private Sub TurnGlobalSToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TurnGlobalSToolStripMenuItem.Click

    End Sub
End Class
