' Lists the appointments of an Outlook folder in a grid, over a picked date range, keeping only
' those that carry a positive action token, and opens either the linked action or the Outlook item
' from a row. HandleMe resets the date pickers through Init and then calls LoadGrid. The refresh
' button calls LoadGrid with Nothing, so it reads the active explorer's current folder. LoadGrid
' fills a DataTable whose EntryID and ActionID columns are hidden but later read by name: the View
' button handler uses ActionID, and the double-click handler uses EntryID. Every COM object a
' handler obtains is released in its Finally block.
Imports System.Windows.Forms
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Windows.Forms.Control
Imports AddinExpress.MSO
Imports System.Data.OleDb
Imports System.Collections.ObjectModel
Imports System.Data.SqlClient

Public Class ucCalendarExplorer
    ''' <summary>
    ''' Reads the host application from the current add-in module instance on each access; nothing
    ''' is cached in the control.
    ''' </summary>
    Private ReadOnly Property olApp() As Outlook._Application
        Get
            Return ADXAddinModule.CurrentInstance.HostApplication
        End Get
    End Property
    ''' <summary>
    ''' While this is False, every LoadGrid call hides the key columns again and restyles the View
    ''' column after rebinding.
    ''' </summary>
    Private m_GridLayout As Boolean = False
    ''' <summary>
    ''' Holds only the folder's short Name, not the path that CurrentFolderName builds for the
    ''' status label.
    ''' </summary>
    Public GridCurrentFolderName As String = ""
    Private m_sDate As Date
    Private m_eDate As Date

    ''' <summary>
    ''' Builds a root-first path by climbing Parent from the given folder and collecting names
    ''' leaf-first, then reversing them. For example, a Calendar folder under a store folder named
    ''' Mailbox collects Calendar, Mailbox and returns "Mailbox\Calendar\", with a trailing
    ''' backslash. Any exception returns whatever has been built so far, possibly "".
    ''' </summary>
    Public Function CurrentFolderName(ByVal folder As Outlook.MAPIFolder) As String
        Dim FullName As String = ""
        Dim bSharedCalendar As Boolean = False

        Try
            Dim col As New Collection

            col.Add(folder.Name)
            ' If even reading Parent throws, the folder is reported as "Shared Calendar" instead
            ' of a path.
            Try
                Dim o As Object = folder.Parent
                Dim ok As Object = DBNull.Value
            Catch ex As Exception
                bSharedCalendar = True
            End Try

            If bSharedCalendar = False Then
                ' In practice the loop ends through the Catch, once Parent can no longer be cast
                ' to a MAPIFolder, as happens at the top of a store.
                While folder.Parent IsNot DBNull.Value
                    Try
                        folder = CType(folder.Parent, Outlook.MAPIFolder)
                        col.Add(folder.Name)
                    Catch ex As Exception
                        Exit While
                    End Try
                End While
                ' Collection is 1-based, so the index runs from Count down to 1 to put the root
                ' name first.
                Dim i As Integer = 0
                i = col.Count
                While i >= 1
                    FullName += CStr(col.Item(i)) + "\"
                    i -= 1
                End While
            Else
                FullName = "Shared Calendar"
            End If

        Catch ex As Exception

        End Try
        Return FullName
    End Function

    ''' <summary>
    ''' Passing Nothing loads the active explorer's current folder. Errors outside the Restrict
    ''' block are swallowed silently, and the grid keeps its previous contents. The Finally block
    ''' releases olMAPIFolder even when the caller supplied it, so a caller must not use that folder
    ''' afterwards.
    ''' </summary>
    Public Sub LoadGrid(ByVal olMAPIFolder As Outlook.MAPIFolder)
        Dim olItems As Outlook.Items = Nothing
        Dim olItemsObj As Outlook._Items = Nothing
        Dim olCustomProps As Outlook.UserProperty = Nothing
        Dim olApptthisCall As Outlook._AppointmentItem = Nothing
        Dim olAppts As Outlook._Items = Nothing
        Dim olExplorer As Outlook._Explorer = Nothing

        Dim ds As New DataTable

        Try
            If olMAPIFolder Is Nothing Then
                'Get current folder from outlook...
                olExplorer = Me.olApp.ActiveExplorer
                olMAPIFolder = olExplorer.CurrentFolder
            End If

            Dim fullname As String = CurrentFolderName(olMAPIFolder)

            tslFolder.Text = fullname

            GridCurrentFolderName = olMAPIFolder.Name

            ' The grid styling below and both grid event handlers look these columns up by name,
            ' so renaming one breaks them.
            ds.Columns.Add("EntryID", GetType(String))
            ds.Columns.Add("ActionID", GetType(Integer))
            ds.Columns.Add("View", GetType(String))
            ds.Columns.Add("Date", GetType(DateTime))
            ds.Columns.Add("Subject", GetType(String))
            ds.Columns.Add("Recurring", GetType(Boolean))

            Dim sStart, sEnd As String
            Dim d1, d2 As Date

            ' The picked range is widened a day on each side: dtStart 5/10 and dtEnd 5/20 give
            ' 5/9 11:59 PM to 5/21 12:01 AM. Only the date parts of the pickers are used.
            d1 = Me.dtEnd.Value
            d1 = d1.AddDays(1) 'needs to be end of next day
            d2 = Me.dtStart.Value
            d2 = d2.AddDays(-1) 'start the day before
            ' The strings take the user's regional short date and time, as Restrict reads them.
            sEnd = d1.Date.AddMinutes(1).ToString("g")
            ' The start bound is compared with >= and the end bound with <. An item starting at
            ' 12:01 AM on the day after dtEnd is therefore excluded, while one at 11:59 PM the day
            ' before dtStart is included.
            sStart = d2.Date.AddHours(23).AddMinutes(59).ToString("g")

            ' Folders of any other item type bind an empty table, and the caption then reads "0
            ' Appointments".
            If olMAPIFolder.DefaultItemType = Outlook.OlItemType.olAppointmentItem Then
                Dim filter As String = ""

                ' The Ixrenia filter needs a token user property above '0', compared as a string.
                ' The other branch filters only on an appointment date property by its schema
                ' name, so it has no token condition.
                If (AddinModule.DataProvider.GetProviderName() = "Ixrenia") Then
                    ' Jet-style syntax: property names go in square brackets, and values in
                    ' single-quoted strings.
                    filter += "[" + AddinModule.s_TokenName + "] > '0'"
                    filter += " And [Start] >= '" + sStart + "' And [Start] < '" + sEnd + "'"
                Else
                    ' The @SQL= prefix switches Restrict to DASL syntax, where the property is
                    ' named by its schema string in double quotes.
                    filter += "@SQL=""http://schemas.microsoft.com/mapi/id/{00062008-0000-0000-C000-000000000046}/85160040" + """ >= '" + sStart + "'"

                    filter += " AND ""http://schemas.microsoft.com/mapi/id/{00062008-0000-0000-C000-000000000046}/85160040" + """ < '" + sEnd + "'"

                End If

                olItemsObj = olMAPIFolder.Items
                Try
                    ' Restrict returns a new filtered Items collection; the folder's own Items
                    ' collection is left unfiltered.
                    olItems = olItemsObj.Restrict(filter)
                    ' Outlook Items are indexed from 1 to Count.
                    For i = 1 To olItems.Count
                        If TypeOf olItems.Item(i) Is Outlook._AppointmentItem Then
                            Dim propvalue As Long = 0
                            olApptthisCall = CType(olItems.Item(i), Outlook._AppointmentItem)

                            If (AddinModule.DataProvider.GetProviderName() = "Ixrenia") Then

                                With olApptthisCall.UserProperties

                                    olCustomProps = .Item(AddinModule.s_TokenName)
                                    ' If the token property is missing or not numeric, this line
                                    ' throws. Control jumps to the filter Catch, which ends the
                                    ' loop, and the rows added so far are still bound below.
                                    propvalue = CLng(olCustomProps.Value)

                                End With
                            Else
                                Dim propAccessor As New clsPropAccessor()
                                ' The other provider reads the token as an extended property
                                ' through clsPropAccessor rather than through UserProperties.
                                propvalue = propAccessor.GetAppointmentExtendedProperty(CType(olApptthisCall, Outlook.AppointmentItem), AddinModule.s_TokenName)
                            End If

                            ' Values must follow the column order added above. Only appointments
                            ' linked to an action get a row.
                            If propvalue > 0 Then ds.Rows.Add(olApptthisCall.EntryID, propvalue, "", olApptthisCall.Start, If(olApptthisCall.Subject Is Nothing, "", olApptthisCall.Subject), olApptthisCall.IsRecurring)

                        End If
                    Next
                Catch exFilter As Exception
                    MsgBox("LoadGrid - Filter " + exFilter.Message)
                End Try
            End If

            ' Assigning a new table on each load replaces all rows from the previous folder or
            ' range.
            Me.ugAppts.DataSource = ds
            If m_GridLayout = False Then
                ugAppts.DisplayLayout.Bands(0).Columns("EntryID").Hidden = True
                ugAppts.DisplayLayout.Bands(0).Columns("ActionID").Hidden = True
                ugAppts.DisplayLayout.Bands(0).Columns("Recurring").Hidden = True
                ugAppts.DisplayLayout.Bands(0).Columns("View").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Button
                ugAppts.DisplayLayout.Bands(0).Columns("View").CellButtonAppearance.ImageHAlign = Infragistics.Win.HAlign.Center
                Me.ugAppts.Rows.Band.Columns("View").ButtonDisplayStyle = Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.Always
                ugAppts.DisplayLayout.Bands(0).Columns("View").Width = 40
                ugAppts.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.True
            End If
            ' For example, three kept appointments give the caption "3 Appointments (double click
            ' to view)".
            Me.ugAppts.Text = ds.Rows.Count.ToString + " Appointments (double click to view)"


        Catch ex As Exception
        Finally
            If olItems IsNot Nothing Then
                Marshal.ReleaseComObject(olItems)
            End If
            If olItemsObj IsNot Nothing Then
                Marshal.ReleaseComObject(olItemsObj)
            End If
            If olCustomProps IsNot Nothing Then
                Marshal.ReleaseComObject(olCustomProps)
            End If
            If olApptthisCall IsNot Nothing Then
                Marshal.ReleaseComObject(olApptthisCall)
            End If
            If olAppts IsNot Nothing Then
                Marshal.ReleaseComObject(olAppts)
            End If
            If olMAPIFolder IsNot Nothing Then
                Marshal.ReleaseComObject(olMAPIFolder)
            End If
            If olExplorer IsNot Nothing Then
                Marshal.ReleaseComObject(olExplorer)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads the ActionId cell of the active row and checks through the data provider that the
    ''' action exists. Only if it does is the action opened, either in an external program or in a
    ''' browser. Any failure is swallowed with no message.
    ''' </summary>
    Private Sub ugAppts_ClickCellButton(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles ugAppts.ClickCellButton
        Try
            Dim iActionID As String = Me.ugAppts.ActiveRow.Cells("ActionId").Text
            Dim param As New SqlParameter
            param.ParameterName = "@UIActionID"
            param.Value = iActionID

            If AddinModule.DataProvider.ActionExists(param) Then
                If (AddinModule.DataProvider.GetProviderName() = "Ixrenia") Then
                    ' The id is appended with no separator, so action 42 is passed as the argument
                    ' "ActionID42".
                    System.Diagnostics.Process.Start(AddinModule.s_IxreniaPath, "ActionID" + iActionID.ToString)
                Else
                    Dim NoteEditURL As String = AddinModule.GetConfigValue("ViewURLBase")

                    ' Ensures exactly one slash between the configured base and the relative path,
                    ' whether or not the base already ends in one.
                    If Not NoteEditURL.EndsWith("/") Then
                        NoteEditURL += "/"
                    End If

                    NoteEditURL += "Outlook/ViewActionRequest?ActionUID=" + iActionID.ToString()
                    Helpers.LaunchBrowser(NoteEditURL)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' First opens the row's item directly by EntryID. If that fails, it searches the explorer's
    ''' current folder for an item whose token equals the row's ActionID and opens the first match.
    ''' No match shows nothing, and the message box appears only if the search itself throws,
    ''' reporting the first error.
    ''' </summary>
    Private Sub ugAppts_DoubleClickCell(sender As Object, e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs) Handles ugAppts.DoubleClickCell
        Dim olItems As Outlook.Items = Nothing
        Dim olItemsObj As Outlook._Items = Nothing
        Dim olCustomProps As Outlook.UserProperty = Nothing
        Dim olApptthisCall As Outlook._AppointmentItem = Nothing
        Dim olAppts As Outlook._Items = Nothing
        Dim olFolder As Outlook.MAPIFolder = Nothing
        Dim olNS As Outlook._NameSpace = Nothing
        Dim olExplorer As Outlook._Explorer = Nothing

        Try
            If Me.ugAppts.ActiveRow IsNot Nothing Then
                If Me.ugAppts.ActiveRow.Cells("EntryID") IsNot Nothing Then
                    Dim EntryID As String = Me.ugAppts.ActiveRow.Cells("EntryID").Text

                    Try
                        ' olNS is assigned before the lookup, so the fallback below can reuse it.
                        ' If GetNamespace itself fails, olNS stays Nothing and the fallback falls
                        ' through to the message box.
                        olNS = Me.olApp.GetNamespace("MAPI")
                        olApptthisCall = CType(olNS.GetItemFromID(EntryID), Outlook._AppointmentItem)
                        olApptthisCall.Display()

                    Catch ex1 As Exception
                        'Try looking in the current folder by token.
                        Try
                            olExplorer = Me.olApp.ActiveExplorer
                            olFolder = olExplorer.CurrentFolder
                            olFolder = olNS.GetFolderFromID(olFolder.EntryID)

                            olAppts = olFolder.Items
                            ' The token is compared as a quoted string equal to the ActionID cell
                            ' text.
                            olItems = olAppts.Restrict("[" + AddinModule.s_TokenName + "] = '" + Me.ugAppts.ActiveRow.Cells("ActionID").Text + "'")
                            If olItems.Count > 0 Then
                                olApptthisCall = CType(olItems.Item(1), Outlook._AppointmentItem)
                                olApptthisCall.Display()
                            End If
                        Catch exx As Exception
                            MsgBox("Could not open the selected appoitment" + vbCrLf + ex1.Message, MsgBoxStyle.Critical, "Ixrenia Outlook Add-in")
                        End Try
                    End Try

                End If
            End If


        Catch ex As Exception
        Finally
            If olItems IsNot Nothing Then
                Marshal.ReleaseComObject(olItems)
            End If
            If olItemsObj IsNot Nothing Then
                Marshal.ReleaseComObject(olItemsObj)
            End If
            If olCustomProps IsNot Nothing Then
                Marshal.ReleaseComObject(olCustomProps)
            End If
            If olApptthisCall IsNot Nothing Then
                Marshal.ReleaseComObject(olApptthisCall)
            End If
            If olAppts IsNot Nothing Then
                Marshal.ReleaseComObject(olAppts)
            End If
            If olFolder IsNot Nothing Then
                Marshal.ReleaseComObject(olFolder)
            End If
            If olExplorer IsNot Nothing Then
                Marshal.ReleaseComObject(olExplorer)
            End If
            If olNS IsNot Nothing Then
                Marshal.ReleaseComObject(olNS)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Reloads from the active explorer's folder using the pickers' current dates, which are not
    ''' reset here.
    ''' </summary>
    Private Sub cmdRefresh_Click(sender As Object, e As EventArgs) Handles cmdRefresh.Click
        LoadGrid(Nothing)
    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        Dim hlp As New FormHelp("Outlook.CalendarTools")
    End Sub

    ''' <summary>
    ''' Sets the default range from today to 30 days ahead. After LoadGrid widens it, the query runs
    ''' from 11:59 PM yesterday to 12:01 AM on day 31.
    ''' </summary>
    Public Sub Init()
        Me.dtStart.Value = Today()
        Me.dtEnd.Value = Today.AddDays(30)

    End Sub
    ''' <summary>
    ''' Each call resets the pickers through Init before loading, so any range the user picked
    ''' earlier is discarded.
    ''' </summary>
    Friend Sub HandleMe(ByVal olMAPIFolder As Outlook.MAPIFolder)

        Init()
        LoadGrid(olMAPIFolder)

    End Sub

End Class
