' The form lists the current employee's email routing and blocking rules in a grid and lets the
' user add, edit and delete them. Each add choice or the Edit button opens frmJXRoutes_Edit. On OK
' the dialog's values go to Email_RoutingRulesIDU, with an insert, update or delete command.
' LoadGrid then rebuilds the grid from the database. m_DT holds the last loaded table and is
' handed to the dialog, and m_isDirty records a completed change so that closing the form calls
' the archive routine. Errors from these calls are logged through MyDebug.
Imports System.Text

Public Class frmJxRoutes
    Private m_ConnectionString As String = AddinModule.s_ConnectionString
    ''' <summary>
    ''' Replaced on each successful LoadGrid by the first returned table; the same reference is
    ''' given to the edit dialog as CurrentRoutes, so the dialog sees the most recent load.
    ''' </summary>
    Private m_DT As New DataTable
    ''' <summary>
    ''' Converts the form's background color to an HTML color string so the welcome page matches the
    ''' form.
    ''' </summary>
    Private ReadOnly Property ThisBackColor As String
        Get
            Return ColorTranslator.ToHtml(Me.BackColor)
        End Get
    End Property

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Set only after an insert, update or delete call returns without an exception; FormClosing
    ''' reads it to decide on archiving.
    ''' </summary>
    Public m_isDirty As Boolean = False

    ''' <summary>
    ''' Rebuilt on every read, taking its body color from ThisBackColor; the form's Load handler
    ''' shows it in WebBrowser1.
    ''' </summary>
    Private ReadOnly Property HTML_Welcome As String
        Get
            Dim hpa As New StringBuilder
            hpa.Append("<body bgcolor=""" & ThisBackColor & """>")
            hpa.Append("<b><font face=""Verdana"" size=""1"">")
            hpa.Append("<b>Welcome to Ixrenia Routing</b><hr>")
            hpa.Append("Here you can override how the add-in imports emails by:")
            hpa.Append("<ul>")
            hpa.Append("<li>Blocking emails from specific email addresses, domains or emails you're copied on</li>")
            hpa.Append("<li>Route emails from a given email addresses or domain to a specific client</li>")
            hpa.Append("<li>Route emails with certain text in the subject to specific clients</li>")
            hpa.Append("</ul>")
            hpa.Append("To add a new route click the Add New Ixrenia Routing Rule button...</font></body>")
            Return hpa.ToString
        End Get
    End Property
    Private Sub RouteByEmailAddress_Click(sender As Object, e As EventArgs) Handles RouteByEmailAddress.Click
        AddNewRoute("RouteByAddress")
    End Sub

    Private Sub RouteByDomain_Click(sender As Object, e As EventArgs) Handles RouteByDomain.Click
        AddNewRoute("RouteByDomain")
    End Sub

    Private Sub RouteBySubject_Click(sender As Object, e As EventArgs) Handles RouteBySubject.Click
        AddNewRoute("RouteBySubject")
    End Sub

    Private Sub BlockEmailAddress_Click(sender As Object, e As EventArgs) Handles BlockEmailAddress.Click
        AddNewRoute("BlockAddress")
    End Sub
    Private Sub BlockDomain_Click(sender As Object, e As EventArgs) Handles BlockDomain.Click
        AddNewRoute("BlockDomain")
    End Sub
    Private Sub ThatYouAreCCdOnToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ThatYouAreCCdOnToolStripMenuItem.Click
        AddNewRoute("BlockCC")
    End Sub


    ''' <summary>
    ''' Opens the edit dialog for a new rule of the given type and inserts the rule only when the
    ''' dialog returns OK.
    ''' </summary>
    Private Sub AddNewRoute(ByVal RouteType As String)
        Dim NewRule As New frmJXRoutes_Edit
        ' RouteID 0 marks the rule as new; the insert also sends @RouteID as 0.
        NewRule.RouteID = 0
        NewRule.RouteType = RouteType
        NewRule.CurrentRoutes = m_DT
        If NewRule.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Try
                ' Every IDU call in this form sends the same eight parameters, and @Command
                ' selects insert, update or delete.
                Dim SqlParams As SqlClient.SqlParameterCollection = AddinModule.DataProvider.GetSqlParameterCollection
                SqlParams.AddWithValue("@EmpID", AddinModule.s_EmpID)
                SqlParams.AddWithValue("@RouteID", 0)
                SqlParams.AddWithValue("@RouteToClientID", NewRule.RouteToClientID)
                SqlParams.AddWithValue("@RouteType", NewRule.RouteType)
                SqlParams.AddWithValue("@EmailAddress", NewRule.EmailAddress)
                SqlParams.AddWithValue("@SearchWords", NewRule.SearchWords)
                SqlParams.AddWithValue("@LastWordBeforePhone", NewRule.LastWordBeforePhone)
                SqlParams.AddWithValue("@Command", "insert")
                AddinModule.DataProvider.Email_RoutingRulesIDU(SqlParams)
                ' If the insert throws, the reload and the dirty flag are both skipped; LoadGrid
                ' logs its own errors, so the flag is still set when only the reload fails.
                LoadGrid()
                m_isDirty = True
            Catch ex As Exception
                AddinModule.MyDebug.HandleLogMsg("ERROR", "JxRoutes: AddNewRoute", "ERROR " & ex.Message & vbCrLf & ex.StackTrace)
            End Try
        End If
        ' Runs whether or not the dialog returned OK, and the Try block keeps an insert error from
        ' skipping it.
        NewRule.Dispose()
    End Sub


    ''' <summary>
    ''' Both buttons start disabled and are enabled only for an active row with a RouteID cell, the
    ''' same test the delete and edit handlers repeat.
    ''' </summary>
    Private Sub ugClients_AfterSelectChange(sender As Object, e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles ugClients.AfterSelectChange
        tsDelete.Enabled = False
        tsEdit.Enabled = False
        If ugClients.ActiveRow IsNot Nothing Then
            If ugClients.ActiveRow.Cells("RouteID") IsNot Nothing Then
                tsDelete.Enabled = True
                tsEdit.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The archive call runs once per closing, however many changes were made, and only if at least
    ''' one change call completed.
    ''' </summary>
    Private Sub frmJxRoutes_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'Archive if needed
        If m_isDirty Then
            AddinModule.DataProvider.Email_RoutingingRulesArchive()
        End If
    End Sub

    ''' <summary>
    ''' Calls the route-to-client query, shows the welcome page and then fills the grid.
    ''' </summary>
    Private Sub frmJxRoutes_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        AddinModule.DataProvider.Email_RoutingingRulesGetRouteToClient()
        WebBrowser1.DocumentText = HTML_Welcome
        LoadGrid()
    End Sub

    ''' <summary>
    ''' Fetches the employee's rules, rebinds the grid to the first table and hides the ID and raw
    ''' rule columns. A missing table or column is logged; the steps before the failure keep their
    ''' effect.
    ''' </summary>
    Private Sub LoadGrid()
        Dim ds As New DataSet
        Try
            Dim SqlParams As SqlClient.SqlParameterCollection = AddinModule.DataProvider.GetSqlParameterCollection
            SqlParams.AddWithValue("EmpID", AddinModule.s_EmpID)
            ds = AddinModule.DataProvider.Email_RoutingRulesLoadGrid(SqlParams)
            m_DT = ds.Tables(0)
            ugClients.DataSource = m_DT
            ugClients.DisplayLayout.Bands(0).Columns("RouteID").Hidden = True
            ugClients.DisplayLayout.Bands(0).Columns("EmpID").Hidden = True
            ugClients.DisplayLayout.Bands(0).Columns("RouteToClientID").Hidden = True
            ugClients.DisplayLayout.Bands(0).Columns("RouteType").Hidden = True
            ugClients.DisplayLayout.Bands(0).Columns("EmailAddress").Hidden = True
            ugClients.DisplayLayout.Bands(0).Columns("SearchWords").Hidden = True
            ugClients.DisplayLayout.Bands(0).Columns("LastWordBeforePhone").Hidden = True
            ugClients.DisplayLayout.Bands(0).Columns("ClientName").Hidden = True
            ' Effective shows as month/day/year with a 12-hour clock and AM/PM.
            ugClients.DisplayLayout.Bands(0).Columns("Effective").MaskInput = "mm/dd/yyyy hh:mm tt"
            ugClients.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.True
            ' The count covers every row returned, for example "You Have 3 Active Ixrenia Routing
            ' Rules".
            ugClients.Text = "You Have " & ds.Tables(0).Rows.Count.ToString & " Active Ixrenia Routing Rules"
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("ERROR", "JxRoutes: LoadGrid", "ERROR " & ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub


    ''' <summary>
    ''' Asks for confirmation, then deletes the active rule by its RouteID and reloads.
    ''' </summary>
    Private Sub tsDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsDelete.Click
        If ugClients.ActiveRow IsNot Nothing Then
            If ugClients.ActiveRow.Cells("RouteID") IsNot Nothing Then
                If MessageBox.Show("Are You Sure You Want To Delete This Ixrenia Routing Rule?", "Ixrenia", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
                    Try
                        Dim SqlParams As SqlClient.SqlParameterCollection = AddinModule.DataProvider.GetSqlParameterCollection
                        SqlParams.AddWithValue("@EmpID", AddinModule.s_EmpID)
                        ' Delete is keyed by RouteID alone; the other fields go as empty strings
                        ' because the shared IDU call takes the full parameter set.
                        SqlParams.AddWithValue("@RouteID", ugClients.ActiveRow.Cells("RouteID").Value)
                        SqlParams.AddWithValue("@RouteToClientID", "")
                        SqlParams.AddWithValue("@RouteType", "")
                        SqlParams.AddWithValue("@EmailAddress", "")
                        SqlParams.AddWithValue("@SearchWords", "")
                        SqlParams.AddWithValue("@LastWordBeforePhone", "")
                        SqlParams.AddWithValue("@Command", "delete")
                        AddinModule.DataProvider.Email_RoutingRulesIDU(SqlParams)
                        LoadGrid()
                        m_isDirty = True
                    Catch ex As Exception
                        AddinModule.MyDebug.HandleLogMsg("ERROR", "JxRoutes: Delete", "ERROR " & ex.Message & vbCrLf & ex.StackTrace)
                    End Try
                End If
            End If
        End If
    End Sub

    Private Sub tsEdit_Click(sender As Object, e As EventArgs) Handles tsEdit.Click
        If ugClients.ActiveRow IsNot Nothing Then
            If ugClients.ActiveRow.Cells("RouteID") IsNot Nothing Then
                Dim EditRule As New frmJXRoutes_Edit
                ' Copies the row into the dialog. The text fields use ToString, so a DBNull cell
                ' becomes an empty string, while RouteID, RouteType and RouteToClientID are
                ' assigned as they come.
                EditRule.RouteID = ugClients.ActiveRow.Cells("RouteID").Value
                EditRule.RouteType = ugClients.ActiveRow.Cells("RouteType").Value
                EditRule.RouteToClientID = ugClients.ActiveRow.Cells("RouteToClientID").Value
                EditRule.EmailAddress = ugClients.ActiveRow.Cells("EmailAddress").Value.ToString
                EditRule.SearchWords = ugClients.ActiveRow.Cells("SearchWords").Value.ToString
                EditRule.LastWordBeforePhone = ugClients.ActiveRow.Cells("LastWordBeforePhone").Value.ToString
                EditRule.ClientName = ugClients.ActiveRow.Cells("ClientName").Value.ToString
                EditRule.CurrentRoutes = m_DT
                If EditRule.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    Try
                        Dim SqlParams As SqlClient.SqlParameterCollection = AddinModule.DataProvider.GetSqlParameterCollection
                        SqlParams.AddWithValue("@EmpID", AddinModule.s_EmpID)
                        ' The RouteID is read back from the dialog so the update targets the same
                        ' rule.
                        SqlParams.AddWithValue("@RouteID", EditRule.RouteID)
                        SqlParams.AddWithValue("@RouteToClientID", EditRule.RouteToClientID)
                        SqlParams.AddWithValue("@RouteType", EditRule.RouteType)
                        SqlParams.AddWithValue("@EmailAddress", EditRule.EmailAddress)
                        SqlParams.AddWithValue("@SearchWords", EditRule.SearchWords)
                        SqlParams.AddWithValue("@LastWordBeforePhone", EditRule.LastWordBeforePhone)
                        SqlParams.AddWithValue("@Command", "update")
                        AddinModule.DataProvider.Email_RoutingRulesIDU(SqlParams)
                        LoadGrid()
                        m_isDirty = True
                    Catch ex As Exception
                        AddinModule.MyDebug.HandleLogMsg("ERROR", "JxRoutes: Edit", "ERROR " & ex.Message & vbCrLf & ex.StackTrace)
                    End Try
                Else
                    ' A cancelled edit still reloads, rebuilding m_DT and the grid from the
                    ' database instead of keeping the table that the dialog was given.
                    LoadGrid()
                End If
                EditRule.Dispose()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Closing goes through FormClosing, so the archive check applies here as it does for any other
    ''' way of closing the form.
    ''' </summary>
    Private Sub tsClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsClose.Click
        Me.Close()
    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        Dim fHelp As New FormHelp("Outlook.InboxRouting")
    End Sub
End Class
