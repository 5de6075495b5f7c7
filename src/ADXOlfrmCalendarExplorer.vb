' Shows an Outlook form region that lists the calendar appointments in the active folder which
' carry a positive action ID under the add-in's token, for the date range picked on the form.
' LoadGrid is the centre: form show, refresh, folder switch and selection change all call it with
' Nothing, so it reads the active explorer's folder, restricts its items by date, reads each
' item's action ID and binds the rows to the grid. CurrentFolderName gives the folder path shown
' in the tool strip. The grid's cell button opens the linked action in the desktop client or a web
' page, and a double click opens the appointment itself. Every COM object taken from Outlook is
' released in Finally blocks or inside the loop.
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Outlook
Imports Infragistics.Win.UltraWinGrid


Public Class ADXOlfrmCalendarExplorer
    Inherits AddinExpress.OL.ADXOlForm

    ''' <summary>
    ''' Reaches Outlook through the add-in module's current instance on each read, so nothing from
    ''' Outlook is cached on the form.
    ''' </summary>
    Private ReadOnly Property olApp() As Outlook._Application
        Get
            Return AddinModule.CurrentInstance.HostApplication
        End Get
    End Property

    ''' <summary>
    ''' Set to True once the grid columns have been styled, so later rebinds keep the same layout
    ''' and don't redo it.
    ''' </summary>
    Private m_GridLayout As Boolean = False
    Public m_CurrentFolderName As String = ""
    Dim m_sDate As Date
    Dim m_eDate As Date

    ''' <summary>
    ''' Builds a fresh DataTable on each call and rebinds it. The caller gives up ownership of
    ''' olMAPIFolder, because the Finally block releases it whether or not it was passed in.
    ''' </summary>
    Public Sub LoadGrid(ByVal olMAPIFolder As Outlook.MAPIFolder)
        Dim oItems As Outlook.Items = Nothing
        Dim oFilteredItems As Outlook._Items = Nothing
        Dim oJCardProperty As Outlook.UserProperty = Nothing
        Dim oJCardProperties As Outlook.UserProperties = Nothing
        Dim oAppt As Outlook._AppointmentItem = Nothing

        Dim oActionItems As Outlook._Items = Nothing
        Dim oActionsExplorer As Outlook._Explorer = Nothing
        Dim dt As New DataTable
        Dim blnVallanorProvider As Boolean = True

        Try
            ' When no folder is given, the active explorer is used. Its folder is released in
            ' Finally along with the explorer.
            If olMAPIFolder Is Nothing Then
                oActionsExplorer = olApp.ActiveExplorer
                olMAPIFolder = oActionsExplorer.CurrentFolder
            End If

            ' Only the Ixrenia provider on an Outlook version starting with "12" uses the Jet
            ' filter on the user property token; every other case uses the DASL filter on the
            ' start time.
            If AddinModule.DataProvider.GetProviderName = "Ixrenia" AndAlso olApp.Version.StartsWith("12") = True Then
                blnVallanorProvider = False
            End If

            ' The indexed default property supplies the path shown in the tool strip label.
            Dim strFolderPath As String = Me.CurrentFolderName(olMAPIFolder)

            tslFolder.Text = strFolderPath

            ' EntryID and ActionID are hidden later but feed the double-click and cell-button
            ' handlers. "View" stays empty and becomes the button column.
            dt.Columns.Add("EntryID", GetType(String))
            dt.Columns.Add("ActionID", GetType(Integer))
            dt.Columns.Add("View", GetType(String))
            dt.Columns.Add("Date", GetType(Date))
            dt.Columns.Add("Subject", GetType(String))
            dt.Columns.Add("Recurring", GetType(Boolean))

            Dim strStartDate As String = ""
            ' The names are crossed: strStartDate holds the upper bound and strEndate the lower
            ' bound. With dtStart on day 10 and dtEnd on day 20, the range runs from 23:59 on day
            ' 9 up to, but not including, 00:01 on day 21. The "g" format follows the current
            ' culture, which is what Outlook's filter strings parse.
            Dim c_EndDate As Date = Me.dtEnd.Value
            c_EndDate = c_EndDate.AddDays(1)
            Dim c_StartDate As Date = Me.dtStart.Value
            c_StartDate = c_StartDate.AddDays(-1) 'Outlook seems to skip first and last day of search results
            strStartDate = c_EndDate.Date.AddMinutes(1).ToString("g")
            Dim strEndate As String = c_StartDate.Date.AddHours(23).AddMinutes(59).ToString("g")

            ' Folders whose default item type is not appointments end up with an empty table, so
            ' the grid shows zero rows.
            If olMAPIFolder.DefaultItemType = OlItemType.olAppointmentItem Then
                ' Retrieve the collection of appointment items in the folder.
                Dim sFilterNonRecur As String = ""

                ' Jet syntax needs the token property to exist on the item, because it compares
                ' the token with '0'. The DASL branch filters on date alone and leaves the action
                ' ID check to the loop.
                If Not blnVallanorProvider Then
                    sFilterNonRecur = "[" & AddinModule.s_TokenName & "] > '0'"
                    sFilterNonRecur = sFilterNonRecur & " And [Start] >= '" & strEndate & "' And [Start] < '" & strStartDate & "'"
                Else
                    sFilterNonRecur = sFilterNonRecur & "@SQL=""http://schemas.microsoft.com/mapi/id/{00062008-0000-0000-C000-000000000046}/85160040"" >= '" & strEndate & "'"
                    sFilterNonRecur = sFilterNonRecur & " AND ""http://schemas.microsoft.com/mapi/id/{00062008-0000-0000-C000-000000000046}/85160040"" < '" & strStartDate & "'"
                End If

                oFilteredItems = olMAPIFolder.Items
                Try
                    oItems = oFilteredItems.Restrict(sFilterNonRecur)
                    ' Outlook collections are 1-based. Any exception inside the loop is swallowed
                    ' by the inner Catch, which ends the scan but keeps the rows already added.
                    For nIndex As Integer = 1 To oItems.Count
                        Dim oItem As Object = oItems.Item(nIndex)
                        If TypeOf oItem Is Outlook._AppointmentItem Then
                            Dim nActionID As Int64 = 0
                            oAppt = oItem
                            ' The Ixrenia provider reads the ID from a user property. Other
                            ' providers read it through clsPropAccessor as an extended property
                            ' under the same token name.
                            If AddinModule.DataProvider.GetProviderName = "Ixrenia" Then
                                oJCardProperties = oAppt.UserProperties
                                If oJCardProperties IsNot Nothing Then
                                    oJCardProperty = oJCardProperties.Item(AddinModule.s_TokenName)
                                    If oJCardProperty IsNot Nothing Then
                                        nActionID = oJCardProperty.Value
                                    End If
                                End If
                            Else
                                Dim objPropAccessor As New clsPropAccessor
                                nActionID = objPropAccessor.GetAppointmentExtendedProperty(oAppt, AddinModule.s_TokenName)
                            End If
                            ' Items without an ID, or with an ID of zero or less, are left out. An
                            ' ID beyond Integer range makes Rows.Add fail, which ends the scan in
                            ' the inner Catch.
                            If nActionID > 0 Then
                                ' A Nothing subject becomes an empty string so the row still adds.
                                dt.Rows.Add(New Object() {oAppt.EntryID, nActionID, "", oAppt.[Start], If(oAppt.Subject, ""), oAppt.IsRecurring})
                            End If
                        End If
                        ' Each iteration releases its own property objects and item. oAppt refers
                        ' to the same item, so it is only cleared and not released a second time
                        ' in Finally.
                        If oJCardProperty IsNot Nothing Then Marshal.ReleaseComObject(oJCardProperty)
                        oJCardProperty = Nothing
                        If oJCardProperties IsNot Nothing Then Marshal.ReleaseComObject(oJCardProperties)
                        oJCardProperties = Nothing
                        If oItem IsNot Nothing Then Marshal.ReleaseComObject(oItem)
                        oAppt = Nothing
                    Next
                Catch ex As Exception
                    'Setting an error handler here could _
                    'trap an expected error
                End Try
            End If

            ' Binding a new table each time replaces the previous rows outright.
            ugAppts.DataSource = dt

            If m_GridLayout = False Then
                ' Hide the individual UIDs, we'll only show the JCards!
                ugAppts.DisplayLayout.Bands(0).Columns("EntryID").Hidden = True
                ugAppts.DisplayLayout.Bands(0).Columns("ActionID").Hidden = True
                ugAppts.DisplayLayout.Bands(0).Columns("Recurring").Hidden = True
                ugAppts.DisplayLayout.Bands(0).Columns("View").Style = ColumnStyle.Button
                ugAppts.DisplayLayout.Bands(0).Columns("View").CellButtonAppearance.ImageHAlign = Infragistics.Win.HAlign.Center
                ugAppts.Rows.Band.Columns("View").ButtonDisplayStyle = ButtonDisplayStyle.Always
                ugAppts.DisplayLayout.Bands(0).Columns("View").Width = 40

                ugAppts.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.True

                m_GridLayout = True
            End If
            ' The caption counts only the rows that passed the ID check, not every item the filter
            ' returned.
            ugAppts.Text = dt.Rows.Count.ToString & " Appointments (double click to view)"
        Catch ex As Exception
            ' Any failure outside the item loop, such as a missing folder or a provider error,
            ' reaches the user as a single message box.
            MsgBox("Could not load the appointments" & vbNewLine & ex.Message, MsgBoxStyle.Critical, "Ixrenia Outlook Add-in")
        Finally
            If oItems IsNot Nothing Then Marshal.ReleaseComObject(oItems)
            If oFilteredItems IsNot Nothing Then Marshal.ReleaseComObject(oFilteredItems)
            If oJCardProperty IsNot Nothing Then Marshal.ReleaseComObject(oJCardProperty)
            If oJCardProperties IsNot Nothing Then Marshal.ReleaseComObject(oJCardProperties)
            If oAppt IsNot Nothing Then Marshal.ReleaseComObject(oAppt)
            If oActionItems IsNot Nothing Then Marshal.ReleaseComObject(oActionItems)
            If olMAPIFolder IsNot Nothing Then Marshal.ReleaseComObject(olMAPIFolder)
            If oActionsExplorer IsNot Nothing Then Marshal.ReleaseComObject(oActionsExplorer)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the Current Folder's full path
    ''' </summary>
    Default Public ReadOnly Property CurrentFolderName(ByVal folder As Outlook.MAPIFolder) As String
        Get
            Dim retvalue As String = ""
            Dim bSharedCalendar As Boolean = False
            Try
                Dim colFolderPath As New Collection
                colFolderPath.Add(folder.Name)
                Dim vFolder As Object

                ' Are we at the root folder
                Try
                    ' Reading Parent throws for folders such as another user's calendar. That
                    ' failure is what marks the shared case.
                    vFolder = folder.Parent
                Catch ex As Exception
                    bSharedCalendar = True
                End Try


                If bSharedCalendar = False Then
                    ' Climbs one level per pass. A Parent or Name read that throws exits the loop,
                    ' so the walk ends at the highest folder Outlook lets it reach.
                    While folder.Parent IsNot DBNull.Value
                        Try
                            folder = folder.Parent
                            colFolderPath.Add(folder.Name)

                        Catch
                            Exit While
                        End Try
                    End While

                    ' The collection holds names from the leaf upward, so it is read backwards
                    ' from Count to 1. Collecting "Calendar" and then "Mailbox" gives
                    ' "Mailbox\Calendar\".
                    Dim c As Integer = 0
                    c = colFolderPath.Count
                    Do While c >= 1
                        retvalue = retvalue + (colFolderPath.Item(c) & "\")
                        c = c - 1
                    Loop
                Else
                    retvalue = "Shared Calendar"
                End If
            Catch
            End Try
            Return retvalue
        End Get
    End Property

    Private Sub ADXOlfrmCalendarExplorer_ADXAfterFormShow() Handles Me.ADXAfterFormShow
        ' Sets the default range of today plus 30 days before the first load, because LoadGrid
        ' reads both pickers.
        dtStart.Value = Today
        dtEnd.Value = Today.AddDays(30)
        m_sDate = Today.AddDays(-30)
        m_eDate = Today.AddDays(-30)
        LoadGrid(Nothing)
    End Sub

    Private Sub ugAppts_ClickCellButton(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles ugAppts.ClickCellButton

        Try
            ' Takes the ID from the active row rather than from the clicked cell's row, and passes
            ' it as a string parameter to the provider's existence check.
            Dim strActionID As String = ugAppts.ActiveRow.Cells("ActionId").Text
            Dim oActionID As New System.Data.SqlClient.SqlParameter
            oActionID.ParameterName = "@UIActionID"
            oActionID.Value = strActionID
            If AddinModule.DataProvider.ActionExists(oActionID) Then

                ' Ixrenia opens the action in its executable with "ActionID" followed by the ID as
                ' the argument. Other providers build a web address from the ViewURLBase setting,
                ' adding one slash if it lacks one.
                If AddinModule.DataProvider.GetProviderName = "Ixrenia" Then
                    System.Diagnostics.Process.Start(AddinModule.s_IxreniaPath, "ActionID" & strActionID.ToString)
                Else
                    Dim strURL As String = AddinModule.GetConfigValue("ViewURLBase")
                    If strURL.EndsWith("/") = False Then
                        strURL = strURL & "/"
                    End If
                    strURL = strURL & "Outlook/ViewActionRequest?ActionUID=" & strActionID.ToString
                    Helpers.LaunchBrowser(strURL)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ugAppts_DoubleClickCell(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs) Handles ugAppts.DoubleClickCell
        Dim oItems As Outlook.Items = Nothing
        Dim oFilteredItems As Outlook._Items = Nothing
        Dim oJCardProperty As Outlook.UserProperty = Nothing

        Dim oAppt As Outlook._AppointmentItem = Nothing
        Dim oActionItems As Outlook._Items = Nothing
        Dim oFolder As Outlook.MAPIFolder = Nothing
        Dim oNameSpace As Outlook._NameSpace = Nothing
        Dim oActionsExplorer As Outlook._Explorer = Nothing
        Try
            If Me.ugAppts.ActiveRow IsNot Nothing Then
                If Me.ugAppts.ActiveRow.Cells("EntryID") IsNot Nothing Then

                    ' The hidden EntryID column lets the first attempt open the item directly
                    ' through the MAPI namespace.
                    Dim strEntryID As String = ugAppts.ActiveRow.Cells("EntryID").Text
                    Try
                        ' This will open calendar items
                        oNameSpace = olApp.GetNamespace("MAPI")
                        oAppt = oNameSpace.GetItemFromID(strEntryID)
                        oAppt.Display()
                    Catch ex2 As Exception
                        ' As a fallback, the current folder is opened again by its entry ID
                        ' through the namespace and its items are restricted by token value equal
                        ' to the row's ActionID. The first match is shown.
                        Try
                            ' Maybe it's in the appointment from a contact?
                            oActionsExplorer = olApp.ActiveExplorer
                            oFolder = oActionsExplorer.CurrentFolder
                            Dim strFolderID As String = oFolder.EntryID
                            Marshal.ReleaseComObject(oFolder)
                            oFolder = Nothing
                            oFolder = oNameSpace.GetFolderFromID(strFolderID)
                            oFilteredItems = oFolder.Items
                            oItems = oFilteredItems.Restrict("[" & AddinModule.s_TokenName & "] = '" & ugAppts.ActiveRow.Cells("ActionID").Text & "'")
                            If oItems.Count > 0 Then
                                oAppt = oItems.Item(1)
                                oAppt.Display()
                            End If
                        Catch exinner As Exception
                            ' Shows the message from the first, direct attempt, and only when the
                            ' fallback fails as well.
                            MsgBox("Could not open the selected appoitment" & vbNewLine & ex2.Message, MsgBoxStyle.Critical, "Ixrenia Outlook Add-in")
                        End Try
                    End Try
                End If
            End If
        Catch ex As Exception

        Finally
            ' Each object is released here whichever path ran, including when the appointment
            ' opened in the first attempt.
            If oItems IsNot Nothing Then Marshal.ReleaseComObject(oItems)
            If oFilteredItems IsNot Nothing Then Marshal.ReleaseComObject(oFilteredItems)
            If oJCardProperty IsNot Nothing Then Marshal.ReleaseComObject(oJCardProperty)
            If oAppt IsNot Nothing Then Marshal.ReleaseComObject(oAppt)
            If oActionItems IsNot Nothing Then Marshal.ReleaseComObject(oActionItems)
            If oFolder IsNot Nothing Then Marshal.ReleaseComObject(oFolder)
            If oActionsExplorer IsNot Nothing Then Marshal.ReleaseComObject(oActionsExplorer)
            If oNameSpace IsNot Nothing Then Marshal.ReleaseComObject(oNameSpace)
        End Try
    End Sub

    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click
        LoadGrid(Nothing)
    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        ' Creates a FormHelp for the "Outlook.CalendarTools" topic key and keeps no reference to
        ' it.
        Dim hf As New FormHelp("Outlook.CalendarTools")

    End Sub

    Private Sub ADXOlfrmCalendarExplorer_ADXBeforeFormShow() Handles Me.ADXBeforeFormShow
        ' The add-in-wide flag hides the region before it appears, so the user never sees the
        ' form.
        If AddinModule.s_HideCalendarExplorer Then
            Hide()
        End If
    End Sub

    Private Sub ADXOlfrmCalendarExplorer_ADXFolderSwitch(sender As Object, args As AddinExpress.OL.ADXOlForm.ADXFolderSwitchEventArgs) Handles Me.ADXFolderSwitch
        ' A folder switch re-reads the explorer's new current folder, because LoadGrid is passed
        ' Nothing.
        LoadGrid(Nothing)
    End Sub

    Private Sub ADXOlfrmCalendarExplorer_ADXSelectionChange() Handles Me.ADXSelectionChange
        ' A change of selection runs the whole restrict-and-scan pass again for the current
        ' folder.
        LoadGrid(Nothing)
    End Sub

End Class
