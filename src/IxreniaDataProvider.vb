' Implements IOutlookDataProvider against a SQL Server database reached through the shared
' AddinModule.s_ConnectionString. Nearly every data member follows one pattern: open a new
' SqlConnection, build a command for a stored procedure or inline SQL, copy the caller's
' parameters onto it, fill a DataSet or execute, and close and dispose the connection in Finally.
' Callers get an empty SqlParameterCollection from GetSqlParameterCollection, fill it, and pass it
' back in. Failures are caught and logged through AddinModule.MyDebug.HandleLogMsg, or swallowed
' silently, and become default results such as an empty DataSet, False, 0 or "". Email_PrepSent's
' DataSetName is the only result that tells failure apart from an empty answer.
Imports System.Data.SqlClient
Imports SharedInterface


Public Class IxreniaDataProvider
    Implements IOutlookDataProvider

    Private _Senderemailaddress As String


    ''' <summary>
    ''' Constant: the provider reports Ready no matter what state the database or AddinModule is in.
    ''' </summary>
    Public ReadOnly Property Status As DataProviderStatus Implements IOutlookDataProvider.Status
        Get
            Return DataProviderStatus.Ready
        End Get
    End Property

    ''' <summary>
    ''' Constant True, so callers that check this flag always take the email-capture path with this
    ''' provider.
    ''' </summary>
    Public ReadOnly Property IsEmailCaptureEnabled As Boolean Implements IOutlookDataProvider.IsEmailCaptureEnabled
        Get
            Return True
        End Get
    End Property

    Sub New()

    End Sub
    ''' <summary>
    ''' Resets shared AddinModule state rather than anything on this instance: the WCF endpoint is
    ''' cleared, the status is set to Ready and s_InitIsComplete is left False for other code to set
    ''' later.
    ''' </summary>
    Public Sub InitDataProvider() Implements IOutlookDataProvider.InitDataProvider
        AddinModule.s_WCFEndpoint = ""
        AddinModule.s_AddinDataProviderStatus = DataProviderStatus.Ready
        AddinModule.s_InitIsComplete = False
    End Sub

    Public Property Senderemailaddress As String Implements IOutlookDataProvider.Senderemailaddress
        Get
            Return _Senderemailaddress
        End Get
        Set(value As String)
            _Senderemailaddress = value
        End Set
    End Property
    ''' <summary>
    ''' Launches PathOrURL through the shell and reports only whether Process.Start threw. True
    ''' means the launch was accepted, not that the target handled the arguments.
    ''' </summary>
    Public Function ViewItemInHost(PathOrURL As String, OpeningArgs As String) As Boolean Implements IOutlookDataProvider.ViewItemInHost
        Dim isOK As Boolean = False
        Try
            ' The argument string is OpeningArgs with "ActionID" prefixed and no separator, so
            ' OpeningArgs "42" is passed as "ActionID42".
            System.Diagnostics.Process.Start(PathOrURL, "ActionID" & OpeningArgs)
            isOK = True
        Catch ex As Exception
            Call AddinModule.MyDebug.HandleLogMsg("Error", "ViewItemInHost", ex.Message)
        End Try
        Return isOK
    End Function

    ''' <summary>
    ''' Returns a new, empty collection on every read, so callers can fill it freely without
    ''' affecting other callers.
    ''' </summary>
    Public ReadOnly Property GetSqlParameterCollection As SqlParameterCollection Implements IOutlookDataProvider.GetSqlParameterCollection
        Get
            ' SqlParameterCollection has no public constructor, so the non-public parameterless
            ' one is invoked through Activator with NonPublic binding and an empty argument array.
            Return _
                DirectCast(
                    Activator.CreateInstance(GetType(SqlParameterCollection),
                        System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic, Nothing,
                        New Object() { }, Nothing), SqlClient.SqlParameterCollection)
        End Get
    End Property

    ''' <summary>
    ''' Constant True: no authorization check is made for this provider.
    ''' </summary>
    Public ReadOnly Property IsAuthorized As Boolean Implements IOutlookDataProvider.IsAuthorized
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Fixed provider name, also used as the caption of this class's connection-error message
    ''' boxes.
    ''' </summary>
    Public ReadOnly Property GetProviderName As String Implements IOutlookDataProvider.GetProviderName
        Get
            Return "Ixrenia"
        End Get
    End Property
    ''' <summary>
    ''' Runs proc_EmailSearchForClient with the caller's parameters and returns every table it
    ''' produces. A failed connection yields an empty DataSet after a message box, and a failed
    ''' query yields whatever was filled before the error, after only a log entry.
    ''' </summary>
    Public Function SeachForClient(ByVal parameterCollection As SqlParameterCollection) As DataSet Implements IOutlookDataProvider.SeachForClient
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim ds As DataSet = New DataSet()

        Dim cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)
        ' Opening in its own Try separates the two failure cases: only a connection failure is
        ' shown to the user, and the early Return leaves the query block unreached.
        Try
            cn.Open()
        Catch ex As Exception
            MessageBox.Show("Could not connect to the Ixrenia database!" & vbCrLf & ex.Message, "Ixrenia",
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ds
        End Try

        Try
            Dim cmd As SqlCommand = New SqlCommand("proc_EmailSearchForClient", cn)

            cmd.CommandType = CommandType.StoredProcedure

            ' Each caller parameter is re-added by name and value instead of being moved, because
            ' a SqlParameter can belong to only one collection. AddWithValue infers the SQL type
            ' from the value, so the caller's declared type and size are not carried over.
            For Each PrmPair As SqlParameter In parameterCollection
                cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next

            da.SelectCommand = cmd
            da.Fill(ds)
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("Error", "SeachForClient", ex.Message)
        Finally
            ' The adapter and connection are released here on both success and failure. Close has
            ' no effect on a connection that is already closed.
            da.Dispose()
            cn.Close()
            cn.Dispose()
        End Try

        Return ds
    End Function
    ''' <summary>
    ''' Returns True only when proc_OLCalendarActionExists yields at least one row in its first
    ''' result table. A connection failure shows a message box and returns False; a query failure is
    ''' logged and also returns False.
    ''' </summary>
    Public Function ActionExists(ActionIDParameter As SqlParameter) As Boolean Implements IOutlookDataProvider.ActionExists
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim ds As DataSet = New DataSet()
        Dim strconn As String = AddinModule.s_ConnectionString
        Dim cn As SqlConnection = New SqlConnection(strconn)
        Dim Exists As Boolean = False
        Try
            cn.Open()
        Catch ex As Exception
            MessageBox.Show("Could not connect to the Ixrenia database!" & vbCrLf & ex.Message, "Ixrenia",
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Exists
        End Try


        Try
            Dim cmd As SqlCommand = New SqlCommand("proc_OLCalendarActionExists", cn)
            cmd.CommandType = CommandType.StoredProcedure
            ' Unlike most members here, the parameter name is fixed as "ActionID" and only the
            ' value of ActionIDParameter is used, so the caller's ParameterName has no effect.
            cmd.Parameters.AddWithValue("ActionID", ActionIDParameter.Value)

            da.SelectCommand = cmd
            da.Fill(ds)

            ' Both checks are needed: a procedure that returns no result set leaves Tables empty,
            ' and one that returns an empty result set leaves Rows empty. Either case counts as
            ' not existing.
            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    Exists = True
                End If
            End If
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("Error", "ActionExists", ex.Message)
        Finally
            da.Dispose()
            cn.Close()
            cn.Dispose()
        End Try

        Return Exists
    End Function

    Public Sub MissedEmailsCleanup(ids As List(Of String)) Implements IOutlookDataProvider.MissedEmailsCleanup

    End Sub

    Public Function HandleMissedEmails() As DataSet Implements IOutlookDataProvider.HandleMissedEmails

        Return New DataSet
    End Function
    Public Function AddinVersionCheck(ByVal parameterCollection As SqlParameterCollection) As DataSet Implements IOutlookDataProvider.AddinVersionCheck
        Return New DataSet
    End Function

    ''' <summary>
    ''' Returns the DataSet filled by proc_EmailListByActionID for one action. Here, unlike in
    ''' SeachForClient, the connection is opened inside the same Try, so a connection failure is
    ''' only logged and an empty DataSet is returned.
    ''' </summary>
    Public Function ManageEmail_Load(ActionIDParameter As SqlParameter) As DataSet Implements IOutlookDataProvider.ManageEmail_Load
        ' Create a DataSet.
        ' Open a DataAdapter.
        Dim Da As SqlDataAdapter = New SqlDataAdapter()
        Dim Ds As DataSet = New DataSet()
        Dim Cmd As SqlCommand = Nothing
        Dim cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)

        Try
            cn.Open()

            Cmd = New SqlCommand("proc_EmailListByActionID", cn)

            Cmd.CommandType = CommandType.StoredProcedure
            ' The caller's parameter name is used as given, so it must match the procedure's
            ' parameter name, with or without the leading @.
            Cmd.Parameters.AddWithValue(ActionIDParameter.ParameterName, ActionIDParameter.Value)

            Da.SelectCommand = Cmd
            Da.Fill(Ds)
        Catch ex As Exception
            Call AddinModule.MyDebug.HandleLogMsg("Error", "ManageEmail_Load", ex.Message)
        Finally
            cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            cn.Dispose()
        End Try

        Return Ds
    End Function

    ''' <summary>
    ''' Same flow as ManageEmail_Load, except that it calls proc_EmailListByActionIDNoLoad; on any
    ''' error the caller receives an empty DataSet.
    ''' </summary>
    Public Function ManageEmail_Load_NoData(ActionIDParameter As SqlParameter) As DataSet Implements IOutlookDataProvider.ManageEmail_Load_NoData
        ' Create a DataSet.
        ' Open a DataAdapter.
        Dim Da As SqlDataAdapter = New SqlDataAdapter()
        Dim Ds As DataSet = New DataSet()
        Dim Cmd As SqlCommand = Nothing
        Dim cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)

        Try
            cn.Open()

            Cmd = New SqlCommand("proc_EmailListByActionIDNoLoad", cn)

            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.Parameters.AddWithValue(ActionIDParameter.ParameterName, ActionIDParameter.Value)

            Da.SelectCommand = Cmd
            Da.Fill(Ds)
        Catch ex As Exception
            Call AddinModule.MyDebug.HandleLogMsg("Error", "ManageEmail_Load_NoData", ex.Message)
        Finally
            cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            cn.Dispose()
        End Try

        Return Ds
    End Function

    ''' <summary>
    ''' Runs proc_EmailMoveToNewAction and returns the ActionID column of the first row of its first
    ''' table, or 0 when there is no row or any step fails.
    ''' </summary>
    Public Function ManageEmail_MoveToNewAction(ByVal parameterCollection As SqlParameterCollection) As Long Implements IOutlookDataProvider.ManageEmail_MoveToNewAction
        ' Create a DataSet.
        ' Open a DataAdapter.
        Dim Da As SqlDataAdapter = New SqlDataAdapter()
        Dim Ds As DataSet = New DataSet()
        Dim Cmd As SqlCommand = Nothing
        Dim cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)
        Dim ActionID As Long = 0
        Try
            cn.Open()

            Cmd = New SqlCommand("proc_EmailMoveToNewAction", cn)

            Cmd.CommandType = CommandType.StoredProcedure

            For Each PrmPair As SqlParameter In parameterCollection
                Cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next

            Da.SelectCommand = Cmd
            Da.Fill(Ds)

            If Ds.Tables.Count > 0 Then
                If Ds.Tables(0).Rows.Count > 0 Then
                    ' If the procedure returns a first row with ActionID 1234, the method returns
                    ' 1234. A missing ActionID column or a DBNull value throws here, and the
                    ' method falls back to 0 after logging.
                    ActionID = CLng(Ds.Tables(0).Rows(0).Item("ActionID"))
                End If
            End If

        Catch ex As Exception
            Call AddinModule.MyDebug.HandleLogMsg("Error", "ManageEmail_MoveToNewAction", ex.Message)
        Finally
            cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            cn.Dispose()
        End Try

        Return ActionID
    End Function

    ''' <summary>
    ''' Runs proc_EmailMoveConfirm and treats any row in the first result table as confirmation. Row
    ''' contents are not read.
    ''' </summary>
    Public Function ManageEmail_MoveConfirm(ByVal parameterCollection As SqlParameterCollection) As Boolean Implements IOutlookDataProvider.ManageEmail_MoveConfirm
        ' Create a DataSet.
        ' Open a DataAdapter.
        Dim Cmd As SqlCommand = Nothing
        Dim Da As SqlDataAdapter = New SqlDataAdapter()
        Dim Ds As DataSet = New DataSet()

        Dim cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)
        Dim MoveConfirmed As Boolean = False

        Try
            cn.Open()

            Cmd = New SqlCommand("proc_EmailMoveConfirm", cn)
            Cmd.CommandType = CommandType.StoredProcedure

            For Each PrmPair As SqlParameter In parameterCollection
                Cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next

            Da.SelectCommand = Cmd
            Da.Fill(Ds)

            ' No result set, an empty result set and any exception all lead to False.
            If Ds.Tables.Count > 0 Then
                If Ds.Tables(0).Rows.Count > 0 Then
                    MoveConfirmed = True
                End If
            End If
        Catch ex As Exception
            Call AddinModule.MyDebug.HandleLogMsg("Error", "ManageEmail_MoveConfirm", ex.Message)
        Finally
            cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            cn.Dispose()
        End Try

        Return MoveConfirmed
    End Function

    ''' <summary>
    ''' Executes proc_EmailMoveToExistingAction without reading a result set. On an exception the
    ''' function reaches End Function without a Return, so it yields the Boolean default, False.
    ''' </summary>
    Public Function ManageEmail_MoveToExistingAction(ByVal parameterCollection As SqlParameterCollection) As Boolean Implements IOutlookDataProvider.ManageEmail_MoveToExistingAction
        ' Create a DataSet.
        ' Open a DataAdapter.
        Dim Cmd As SqlCommand = Nothing

        Dim cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)

        Try
            cn.Open()

            Cmd = New SqlCommand("proc_EmailMoveToExistingAction", cn)
            Cmd.CommandType = CommandType.StoredProcedure

            For Each PrmPair As SqlParameter In parameterCollection
                Cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next

            Cmd.ExecuteNonQuery()
            ' True is returned from inside Try, and the Finally block still runs before the caller
            ' gets the value.
            Return True
        Catch ex As Exception
            Call AddinModule.MyDebug.HandleLogMsg("Error", "ManageEmail_MoveToExistingAction", ex.Message)
        Finally
            cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs proc_EmailRemoveFromAction for one email and then deletes from disk each file named in
    ''' the FileName column of the rows it returns. True is returned once the loop completes. A
    ''' database error yields False, the Boolean default, after logging.
    ''' </summary>
    Public Function ManageEmail_RemoveFromAction(EmailIDParameter As SqlParameter) As Boolean Implements IOutlookDataProvider.ManageEmail_RemoveFromAction
        ' Create a DataSet.
        ' Open a DataAdapter.
        Dim Cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim ds As DataSet = New DataSet()

        Dim cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)

        Try
            cn.Open()
            Cmd = New SqlCommand("proc_EmailRemoveFromAction", cn)
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.Parameters.AddWithValue(EmailIDParameter.ParameterName, EmailIDParameter.Value)
            da.SelectCommand = Cmd
            da.Fill(ds)

            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    For Each dr As DataRow In ds.Tables(0).Rows
                        ' Appending "" lets a DBNull FileName compare as an empty string, so rows
                        ' without a file name are skipped without a conversion error.
                        If dr("FileName") & "" <> "" Then
                            If My.Computer.FileSystem.FileExists(CStr(dr("FileName"))) Then
                                ' Each deletion has its own empty Catch, so a locked or protected
                                ' file is skipped and the remaining rows are still processed. The
                                ' method still returns True.
                                Try
                                    My.Computer.FileSystem.DeleteFile(CStr(dr("FileName")))
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    Next
                End If
            End If
            ' The result does not reflect whether any file was actually found or deleted.
            Return True

        Catch ex As Exception
            Call AddinModule.MyDebug.HandleLogMsg("Error", "ManageEmail_RemoveFromAction", ex.Message)
        Finally
            cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            cn.Dispose()
            da.Dispose()
            ds.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs proc_EmailMoveCleanUp and then, unless DeletedFromAction is True, checks whether the
    ''' action ActionID has any emails or documents left. If it has none and s_CanDeleteActions is
    ''' set, the user is asked twice, and the Ixrenia application is launched to delete the action.
    ''' Errors are logged and nothing is returned.
    ''' </summary>
    Public Sub ManageEmail_CleanUp(ByVal parameterCollection As SqlParameterCollection, ActionID As Long, DeletedFromAction As Boolean) Implements IOutlookDataProvider.ManageEmail_CleanUp
        ' Create a DataSet.
        ' Open a DataAdapter.
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim ds As DataSet = New DataSet()
        Dim Cmd As SqlCommand = Nothing
        Dim cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)
        Try
            cn.Open()
            Cmd = New SqlCommand("proc_EmailMoveCleanUp", cn)
            Cmd.CommandType = CommandType.StoredProcedure

            For Each PrmPair As SqlParameter In parameterCollection
                Cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next

            Cmd.ExecuteNonQuery()

            ' When the email was removed from its action, no deletion check or prompt follows;
            ' only the clean-up procedure runs.
            If DeletedFromAction = False Then
                'Check if action should be deleted
                Dim SQL As String = "SELECT dbo.tblClientActions.ClientActionID, dbo.tblClientActionsEmails.EmailID, dbo.tblClientActionsDocuments.ClientActionDocumentID"
                SQL += " FROM dbo.tblClientActions LEFT OUTER JOIN"
                SQL += " dbo.tblClientActionsDocuments ON dbo.tblClientActions.ClientActionID = dbo.tblClientActionsDocuments.ClientActionID LEFT OUTER JOIN"
                SQL += " dbo.tblClientActionsEmails ON dbo.tblClientActions.ClientActionID = dbo.tblClientActionsEmails.ClientActionID"
                ' The LEFT OUTER JOINs with both IS NULL filters return a row only when the action
                ' exists and has no email and no document. For example, if action 15 has one
                ' email, the joined row carries a non-null EmailID and is filtered out, so no
                ' prompt appears. The ActionID comes from a Long, so only digits and an optional
                ' minus sign enter the text.
                SQL += " WHERE (dbo.tblClientActions.ClientActionID = " & ActionID.ToString & ") AND (dbo.tblClientActionsEmails.EmailID IS NULL) AND "
                SQL += " (dbo.tblClientActionsDocuments.ClientActionDocumentID IS NULL)"

                ' The same command object is reused: switching its text and type turns it from the
                ' stored-procedure call into this ad hoc SELECT on the already open connection,
                ' and the adapter then runs it.
                Cmd.CommandText = SQL
                Cmd.CommandType = CommandType.Text
                da.SelectCommand = Cmd
                da.Fill(ds)

                ' The prompt needs at least one row from the query and the shared
                ' s_CanDeleteActions setting. With either one missing, the Sub ends after the
                ' clean-up procedure.
                If Not ds Is Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 And AddinModule.s_CanDeleteActions Then
                    Dim dr = MessageBox.Show("Would you like to delete the action?" & vbCrLf & _
                                             "Clicking Yes will delete the action that the email was originally assigned to.", _
                                             "Ixrenia Action", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If dr = Windows.Forms.DialogResult.Yes Then
                        'One last check
                        dr = MessageBox.Show("This will permanently delete the action!" & vbCrLf & _
                                             "Are you sure you want to delete it?", _
                                             "Ixrenia Action", MessageBoxButtons.YesNo, MessageBoxIcon.Stop)
                        If dr = Windows.Forms.DialogResult.Yes Then
                            Try
                                Dim TP As New TPQS
                                ' This assignment must match the channel name of the Ixrenia app.
                                TP.OLSalt = "ipc://" & AddinModule.s_IPCChannelName

                                Dim TEMP As String = CStr(TP.MakeTP(ActionID.ToString, "TP"))
                                ' The action is not deleted here. The Ixrenia executable at
                                ' s_IxreniaPath receives "DELETEACTIONID:" followed by the MakeTP
                                ' result.
                                System.Diagnostics.Process.Start(AddinModule.s_IxreniaPath, "DELETEACTIONID:" & TEMP)
                            Catch ex As Exception
                                ' If the launch fails, IxreniaPID is reset to 0 and the exception
                                ' is neither logged nor shown.
                                AddinModule.IxreniaPID = 0
                            End Try
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Call AddinModule.MyDebug.HandleLogMsg("Error", "ManageEmail_CleanUp", ex.Message)
        Finally
            cn.Close()
            da.Dispose()
            ds.Dispose()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            cn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the DataSet from proc_EmailClientInfo for the given client action. Any failure,
    ''' including a failure to open the connection, is logged and gives an empty DataSet.
    ''' </summary>
    Public Function Email_GetClientInfo(ClientActionIDParameter As SqlParameter) As DataSet Implements IOutlookDataProvider.Email_GetClientInfo
        ' Create a DataSet.
        Dim Cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)

        ' Open a DataAdapter.
        Dim Da As SqlDataAdapter = New SqlDataAdapter()
        Dim Ds As DataSet = New DataSet()

        Try
            Cn.Open()

            Dim Cmd As SqlCommand = New SqlCommand("proc_EmailClientInfo", Cn)

            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.Parameters.AddWithValue(ClientActionIDParameter.ParameterName, ClientActionIDParameter.Value)

            Da.SelectCommand = Cmd
            Da.Fill(Ds)
        Catch ex As Exception
            Call AddinModule.MyDebug.HandleLogMsg("Error", "Email_GetClientInfo", ex.Message)
        Finally
            Cn.Close()
            Cn.Dispose()
        End Try

        Return Ds
    End Function

    ''' <summary>
    ''' Despite the name, returns a count, not a flag: the number of rows in the first table from
    ''' proc_EmailHandleMoveToNewActionGetCount, or 0 on error or when no table is produced.
    ''' </summary>
    Public Function Email_IsSingleEmailOnAction(ActionIDParameter As SqlParameter) As Integer Implements IOutlookDataProvider.Email_IsSingleEmailOnAction
        Dim EmailCount As Integer = 0
        Dim Cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)

        Try
            Cn.Open()
            ' Open a DataAdapter.
            Dim Da As SqlDataAdapter = New SqlDataAdapter()
            Dim Ds As DataSet = New DataSet()

            Dim Cmd As SqlCommand = New SqlCommand("proc_EmailHandleMoveToNewActionGetCount", Cn)

            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.Parameters.AddWithValue(ActionIDParameter.ParameterName, ActionIDParameter.Value)

            Da.SelectCommand = Cmd
            Da.Fill(Ds)

            If Ds.Tables.Count > 0 Then
                ' Callers test the count themselves. For example, an action with two email rows
                ' returns 2, and one with a single email row returns 1.
                EmailCount = Ds.Tables(0).Rows.Count
            End If
        Catch ex As Exception
            Call AddinModule.MyDebug.HandleLogMsg("Error", "Email_IsSingleEmailOnAction", ex.Message)
        Finally
            Cn.Close()
            Cn.Dispose()
        End Try

        Return EmailCount
    End Function

    ''' <summary>
    ''' Opens and closes a connection to check that s_ConnectionString works, and optionally tells
    ''' the user the outcome. An empty connection string returns False at once, with no attempt and
    ''' no message.
    ''' </summary>
    Public Function TestDBConnection(ShowMsg As Boolean) As Boolean Implements IOutlookDataProvider.TestDBConnection
        Dim IsConnected As Boolean = False
        If AddinModule.s_ConnectionString <> "" Then

            Dim cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)
            Try
                cn.Open()
                ' The connection is only probed; it is closed straight away when it opened, and no
                ' command is run.
                If cn.State <> ConnectionState.Closed Then cn.Close()
                IsConnected = True
                If ShowMsg = True Then
                    MessageBox.Show("Successfully connected to the SQL database!", "Ixrenia Outlook Add-in",
                        MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End If
            Catch ex As Exception
                AddinModule.MyDebug.HandleLogMsg("Error", "TestDBConnection", ex.Message)
                If ShowMsg = True Then
                    MessageBox.Show("Connection to SQL server failed using '" & AddinModule.s_ConnectionString &
                                    "' with the following error: " & ex.Message, "Ixrenia Outlook Add-in",
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                ' On failure the shared connection string is cleared. Later calls to this method
                ' then return False without trying again until other code sets a new string.
                AddinModule.s_ConnectionString = ""
            Finally
                cn.Dispose()
            End Try
        End If

        Return IsConnected
    End Function

    ''' <summary>
    ''' Looks up the calendar Folderpath in tblOutookConfigOptions by employee, store and folder,
    ''' and optionally by config name. Returns "" on any failure.
    ''' </summary>
    Public Function GetCalendarFolderPath(ByVal parameterCollection As SqlParameterCollection) As String _
        Implements IOutlookDataProvider.GetCalendarFolderPath
        Dim ReturnValue As String = ""
        Dim Cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)
        Try
            Cn.Open()

            Dim da As SqlDataAdapter = New SqlDataAdapter()
            Dim ds As DataSet = New DataSet()

            Dim SQL As String = "Select Folderpath From tblOutookConfigOptions Where"
            SQL += "(Category = 'Calendar') AND "
            SQL += "(EmpID = @EmpID ) AND "
            SQL += "(StoreID = @StoreID ) AND "
            SQL += "(FolderID = @FolderID)"

            ' Four parameters add the OLConfigName filter; any other count leaves it out. For
            ' example, passing @EmpID, @StoreID, @FolderID and @OLConfigName yields a query with
            ' four conditions. The caller's names must match these @ placeholders exactly, because
            ' they are bound by name.
            If parameterCollection.Count = 4 Then
                SQL += " And (OLConfigName = @OLConfigName)"
            End If

            Dim Cmd As New SqlCommand(SQL, Cn)
            For Each PrmPair As SqlParameter In parameterCollection
                Cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next
            Cmd.CommandType = CommandType.Text

            da.SelectCommand = Cmd
            da.Fill(ds)
            If ds.Tables.Count > 0 Then

                ' Only the first row is read. When the query matches nothing, Rows(0) throws, the
                ' error is logged and the method returns "". A DBNull Folderpath also fails in
                ' CStr and ends the same way.
                ReturnValue = CStr(ds.Tables(0).Rows(0).Item("Folderpath"))

            End If
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("Error", "GetCalendarFolderPath", ex.Message)
        Finally
            Cn.Close()
            Cn.Dispose()
        End Try
        Return ReturnValue
    End Function

    Public Sub OptionsToFile() Implements IOutlookDataProvider.OptionsToFile

    End Sub

    Public Sub OptionsToCloud() Implements IOutlookDataProvider.OptionsToCloud

    End Sub
    ''' <summary>
    ''' Inserts one row linking a client action to an Outlook calendar entry, using the five named
    ''' placeholders, which the caller's parameter names must match. Errors, including a connection
    ''' failure, are swallowed with no log entry.
    ''' </summary>
    Public Sub Calendar_RecreateDeletedAppt(ByVal parameterCollection As SqlParameterCollection) _
        Implements IOutlookDataProvider.Calendar_RecreateDeletedAppt
        Dim Cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)
        Try
            Cn.Open()
            Dim SQL As String = "INSERT INTO tblClientActionsOutlookCalendar (ClientActionID, FolderStoreID, FolderEID, EntryId, FolderName)"
            SQL += "Values (@ClientActionID, @FolderStoreID, @FolderEID, @EntryId, @FolderName )"

            Dim Cmd As SqlCommand = New SqlCommand(SQL, Cn)

            For Each PrmPair As SqlParameter In parameterCollection
                Cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next
            Cmd.CommandType = CommandType.Text
            Cmd.ExecuteScalar()
        Catch ex As Exception

        Finally
            Cn.Close()
            Cn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Removes every calendar link row for the given ClientActionID. The command type stays at its
    ''' Text default, and errors are swallowed without logging.
    ''' </summary>
    Public Sub Calendar_ResetAppointment(ByVal parameterCollection As SqlParameterCollection) _
        Implements IOutlookDataProvider.Calendar_ResetAppointment
        Dim Cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)
        Dim Cmd As SqlCommand = Nothing
        Try
            Cn.Open()
            Dim SQL As String = "DELETE FROM tblClientActionsOutlookCalendar WHERE ClientActionID = @ClientActionID"

            Cmd = New SqlCommand(SQL, Cn)

            For Each PrmPair As SqlParameter In parameterCollection
                Cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next

            Cmd.ExecuteScalar()
        Catch ex As Exception

        Finally
            Cn.Close()
            Cn.Dispose()
            If Cmd IsNot Nothing Then Cmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Runs proc_EmailPrepSent and marks the outcome in the DataSet's name, so the caller can tell
    ''' success from failure even when both return no tables.
    ''' </summary>
    Public Function Email_PrepSent(ByVal parameterCollection As SqlParameterCollection) As DataSet _
        Implements IOutlookDataProvider.Email_PrepSent
        ' Create a DataSet.
        Dim Cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)

        ' Open a DataAdapter.
        Dim Da As SqlDataAdapter = New SqlDataAdapter()
        Dim Ds As DataSet = New DataSet()

        Try
            Cn.Open()

            Dim Cmd As SqlCommand = New SqlCommand("proc_EmailPrepSent", Cn)

            Cmd.CommandType = CommandType.StoredProcedure
            For Each PrmPair As SqlParameter In parameterCollection
                Cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next

            Da.SelectCommand = Cmd
            Da.Fill(Ds)
            ' The name is set only after Fill completes, so "PASS" means the connection opened and
            ' the procedure ran without an exception.
            Ds.DataSetName = "PASS"
        Catch ex As Exception
            Call AddinModule.MyDebug.HandleLogMsg("Error", "Email_PrepSent", ex.Message)
            ' Any failure, including a failure to open the connection, leaves the name "ERROR";
            ' tables filled before the error stay in the DataSet.
            Ds.DataSetName = "ERROR"
        Finally
            Cn.Close()
            Cn.Dispose()
        End Try

        Return Ds
    End Function

    Public Sub Email_RoutingingRulesArchive() Implements IOutlookDataProvider.Email_RoutingingRulesArchive

    End Sub

    Public Sub Email_RoutingingRulesGetRouteToClient() Implements IOutlookDataProvider.Email_RoutingingRulesGetRouteToClient

    End Sub

    Public Sub Email_RoutingingRulesInsertRouteToClient(clientName As String, clientID As Long) _
        Implements IOutlookDataProvider.Email_RoutingingRulesInsertRouteToClient

    End Sub

    ''' <summary>
    ''' Returns whatever proc_OutlookRoutingRules produces for the caller's parameters; an empty
    ''' DataSet means either no result or a logged error.
    ''' </summary>
    Public Function Email_RoutingingRules(ByVal parameterCollection As SqlParameterCollection) As DataSet _
        Implements IOutlookDataProvider.Email_RoutingingRules
        ' Create a DataSet.
        Dim Cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)

        ' Open a DataAdapter.
        Dim Da As SqlDataAdapter = New SqlDataAdapter()
        Dim Ds As DataSet = New DataSet()

        Try
            Cn.Open()

            Dim Cmd As SqlCommand = New SqlCommand("proc_OutlookRoutingRules", Cn)

            Cmd.CommandType = CommandType.StoredProcedure
            For Each PrmPair As SqlParameter In parameterCollection
                Cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next

            Da.SelectCommand = Cmd
            Da.Fill(Ds)
        Catch ex As Exception
            Call AddinModule.MyDebug.HandleLogMsg("Error", "Email_RoutingingRules", ex.Message)
        Finally
            Cn.Close()
            Cn.Dispose()
        End Try

        Return Ds
    End Function

    ''' <summary>
    ''' Same stored-procedure fill pattern, against proc_OutlookRoutingRulesLookPhone. The caller
    ''' cannot tell an empty lookup from a logged failure.
    ''' </summary>
    Public Function Email_RoutingRulesLookPhone(ByVal parameterCollection As SqlParameterCollection) As DataSet _
        Implements IOutlookDataProvider.Email_RoutingRulesLookPhone
        Dim Cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim ds As DataSet = New DataSet()
        Try
            Cn.Open()

            Dim Cmd As SqlCommand = New SqlCommand("proc_OutlookRoutingRulesLookPhone", Cn)
            Cmd.CommandType = CommandType.StoredProcedure
            For Each PrmPair As SqlParameter In parameterCollection
                Cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next

            da.SelectCommand = Cmd
            da.Fill(ds)

        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("Error", "Email_RoutingRulesLookPhone", ex.Message)
        Finally
            Cn.Close()
            Cn.Dispose()
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Calls proc_OutlookRoutingRulesIDU through ExecuteScalar and discards the scalar, so only the
    ''' procedure's side effects count. The same procedure is also called by Email_RoutingRulesIDU.
    ''' </summary>
    Public Sub Email_RoutingRulesAddNew(ByVal parameterCollection As SqlParameterCollection) _
        Implements IOutlookDataProvider.Email_RoutingRulesAddNew
        Dim Cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)
        Dim Cmd As SqlCommand = Nothing
        Try
            Cn.Open()
            Cmd = New SqlCommand("proc_OutlookRoutingRulesIDU", Cn)
            For Each PrmPair As SqlParameter In parameterCollection
                Cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.ExecuteScalar()

        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("Error", "Email_RoutingRulesAddNew", ex.Message)
        Finally
            Cn.Close()
            Cn.Dispose()
            If Cmd IsNot Nothing Then Cmd.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Returns the rows of proc_OutlookRoutingRulesGrid for the caller's parameters; failures are
    ''' logged and give an empty DataSet.
    ''' </summary>
    Public Function Email_RoutingRulesLoadGrid(ByVal parameterCollection As SqlParameterCollection) As DataSet _
        Implements IOutlookDataProvider.Email_RoutingRulesLoadGrid
        Dim ds As DataSet = New DataSet()
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim Cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)
        Try
            Cn.Open()
            Dim Cmd As SqlCommand = New SqlCommand("proc_OutlookRoutingRulesGrid", Cn)
            Cmd.CommandType = CommandType.StoredProcedure

            For Each PrmPair As SqlParameter In parameterCollection
                Cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next

            da.SelectCommand = Cmd
            da.Fill(ds)
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("Error", "Email_RoutingRulesLoadGrid", ex.Message)
        Finally
            Cn.Close()
            Cn.Dispose()
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Runs proc_OutlookRoutingRulesIDU through ExecuteNonQuery. Which of its operations takes
    ''' place depends only on the parameters the caller supplies.
    ''' </summary>
    Public Sub Email_RoutingRulesIDU(ByVal parameterCollection As SqlParameterCollection) _
        Implements IOutlookDataProvider.Email_RoutingRulesIDU
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim Cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)
        Dim Cmd As SqlCommand
        Try
            Cn.Open()
            Cmd = New SqlCommand("proc_OutlookRoutingRulesIDU", Cn)
            Cmd.CommandType = CommandType.StoredProcedure
            For Each PrmPair As SqlParameter In parameterCollection
                Cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next
            Cmd.ExecuteNonQuery()
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("Error", "Email_RoutingRulesEmailUsedInRoute", ex.Message)
        Finally
            Cn.Close()
            Cn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the DataSet from proc_OutlookRoutingRulesCheckInuse typed as Object, so callers must
    ''' cast it back to DataSet before reading tables.
    ''' </summary>
    Public Function Email_RoutingRulesEmailUsedInRoute(ByVal parameterCollection As SqlParameterCollection) As Object _
        Implements IOutlookDataProvider.Email_RoutingRulesEmailUsedInRoute
        Dim ds As DataSet = New DataSet()
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim Cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)
        Try
            Cn.Open()
            Dim Cmd As SqlCommand = New SqlCommand("proc_OutlookRoutingRulesCheckInuse", Cn)
            Cmd.CommandType = CommandType.StoredProcedure

            For Each PrmPair As SqlParameter In parameterCollection
                Cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next

            da.SelectCommand = Cmd
            da.Fill(ds)
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("Error", "Email_RoutingRulesEmailUsedInRoute", ex.Message)
        Finally
            Cn.Close()
            Cn.Dispose()
        End Try

        Return ds
    End Function

    Public Function Email_Save(ByVal parameterCollection As SqlParameterCollection,
                               paramatersLocal As SqlParameterCollection) As DataSet Implements IOutlookDataProvider.Email_Save

    End Function

    ''' <summary>
    ''' Fills a DataSet from proc_EmailGetFolderNames with no parameters. Every error is swallowed
    ''' without logging, so an empty DataSet is the only sign of failure.
    ''' </summary>
    Public Function Email_BuildClientFolders() As DataSet Implements IOutlookDataProvider.Email_BuildClientFolders
        Dim Ds As DataSet = New DataSet()
        Dim Da As SqlDataAdapter = New SqlDataAdapter()
        Dim Cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)
        Try
            Cn.Open()
            Dim Cmd As SqlCommand = New SqlCommand("proc_EmailGetFolderNames", Cn)
            Cmd.CommandType = CommandType.StoredProcedure
            Da.SelectCommand = Cmd
            Da.Fill(Ds)
        Catch ex As Exception

        Finally
            Cn.Close()
            Cn.Dispose()
            Da.Dispose()
        End Try

        Return Ds
    End Function

    ''' <summary>
    ''' Runs proc_EmailSaveAttachments and returns the procedure's integer RETURN value as text, or
    ''' "" when it is 0 or when any step fails.
    ''' </summary>
    Public Function Email_SaveAttachments(ByVal parameterCollection As SqlParameterCollection) As String _
        Implements IOutlookDataProvider.Email_SaveAttachments
        Dim ReturnValue As String = ""
        Dim Cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)
        Try
            Cn.Open()

            Dim Cmd As SqlCommand = New SqlCommand("proc_EmailSaveAttachments", Cn)
            Cmd.CommandType = CommandType.StoredProcedure
            For Each PrmPair As SqlParameter In parameterCollection
                Cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next

            Dim Dr As SqlParameter

            ' This parameter has ReturnValue direction, so it receives the procedure's RETURN
            ' status instead of being sent. It is added after the copied caller parameters, and
            ' its name is never sent to the server.
            Dr = New SqlParameter("@EmailAttachID", SqlDbType.Int)

            Dr.Direction = ParameterDirection.ReturnValue

            Cmd.Parameters.Add(Dr)

            Cmd.ExecuteNonQuery()

            ' A procedure ending with RETURN 812 makes the method return "812". A procedure that
            ' ends without RETURN leaves 0, which gives "".
            If Dr.Value <> 0 Then ReturnValue = Dr.Value.ToString


        Catch ex As Exception

            AddinModule.MyDebug.HandleLogMsg("Error", "Email_SaveAttachments", ex.Message)
        Finally
            Cn.Close()
            Cn.Dispose()
        End Try

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Executes proc_EmailHandleMoveToNewAction for its side effects only; errors are logged and
    ''' not reported to the caller.
    ''' </summary>
    Public Sub Email_MoveToNewAction(ByVal parameterCollection As SqlParameterCollection) _
        Implements IOutlookDataProvider.Email_MoveToNewAction
        Dim Cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)
        Dim Cmd As SqlCommand
        Try
            Cn.Open()

            Cmd = New SqlCommand("proc_EmailHandleMoveToNewAction", Cn)
            Cmd.CommandType = CommandType.StoredProcedure
            For Each PrmPair As SqlParameter In parameterCollection
                Cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next
            Cmd.ExecuteNonQuery()
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("Error", "Email_MoveToNewAction", ex.Message)
        Finally
            Cn.Close()
            Cn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Passes one attachment parameter to proc_EmailDeleteAttachments and executes it with no
    ''' result; failures are only logged.
    ''' </summary>
    Public Sub Email_DeleteAttachments(EmailAttachIDParameter As SqlParameter) _
        Implements IOutlookDataProvider.Email_DeleteAttachments
        Dim Cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)
        Try
            Cn.Open()
            Dim Cmd As SqlCommand = New SqlCommand("proc_EmailDeleteAttachments", Cn)
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.Parameters.AddWithValue(EmailAttachIDParameter.ParameterName, EmailAttachIDParameter.Value)
            Cmd.ExecuteNonQuery()
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("Error", "Email_DeleteAttachments", ex.Message)
        Finally
            Cn.Close()
            Cn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Runs proc_EmailMoveAttachments and returns the first column of the last row it reads, or ""
    ''' when there are no rows or an error occurs.
    ''' </summary>
    Public Function Email_MoveAttachments(EmailAttachIDParameter As SqlParameter) As String _
        Implements IOutlookDataProvider.Email_MoveAttachments
        Dim AttachmentPath As String = ""
        Dim Cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)
        Try
            Cn.Open()
            Dim cmd As SqlCommand = New SqlCommand("proc_EmailMoveAttachments", Cn)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.AddWithValue(EmailAttachIDParameter.ParameterName, EmailAttachIDParameter.Value)
            ' CloseConnection makes Rdr.Close also close Cn, so the Close in Finally then has no
            ' effect. GetString throws on a DBNull value, which is logged and leaves the last
            ' value already read.
            Dim Rdr As SqlDataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            ' Each row overwrites the previous one. If three rows come back, the path from the
            ' third row is returned.
            While Rdr.Read = True
                AttachmentPath = Rdr.GetString(0)
            End While
            Rdr.Close()
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("Error", "Email_MoveAttachments", ex.Message)
        Finally
            Cn.Close()
            Cn.Dispose()
        End Try

        Return AttachmentPath
    End Function

    ''' <summary>
    ''' Returns the DataSet from proc_OLCalendarImport. A connection failure is shown to the user
    ''' and returns an empty DataSet; a query failure is only logged.
    ''' </summary>
    Public Function Calendar_Import(ByVal parameterCollection As SqlParameterCollection) As DataSet _
        Implements IOutlookDataProvider.Calendar_Import
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim ds As DataSet = New DataSet()

        Dim Cs As String = AddinModule.s_ConnectionString
        Dim cn As SqlConnection = New SqlConnection(Cs)
        Try
            cn.Open()
        Catch ex As Exception
            MessageBox.Show("Could not connect to the Ixrenia database!" & vbCrLf & ex.Message, "Ixrenia",
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ds
        End Try
        Try

            Dim cmd As SqlCommand = New SqlCommand("proc_OLCalendarImport", cn)
            cmd.CommandType = CommandType.StoredProcedure

            For Each PrmPair As SqlParameter In parameterCollection
                cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next
            da.SelectCommand = cmd
            da.Fill(ds)

        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("Error", "Calendar_Import", ex.Message)
        Finally
            cn.Close()
            da.Dispose()
            cn.Dispose()
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Overwrites the Note of one tblClientActions row with the given text. A connection failure is
    ''' shown in a message box and ends the Sub; an update failure is only logged.
    ''' </summary>
    Public Sub Calendar_ImportUpdateNote(Note As String, ActionID As Long) _
        Implements IOutlookDataProvider.Calendar_ImportUpdateNote

        Dim Cs As String = AddinModule.s_ConnectionString
        Dim Cn As SqlConnection = New SqlConnection(Cs)
        Try
            Cn.Open()
        Catch ex As Exception
            MessageBox.Show("Could not connect to the Ixrenia database!" & vbCrLf & ex.Message, "Ixrenia",
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
        Try
            Dim SQL As String = "Update tblClientActions set Note = @Note Where ClientActionID = @ClientActionID"

            Dim cmd As SqlCommand = New SqlCommand(SQL, Cn)
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "Update tblClientActions set Note = @Note Where ClientActionID = @ClientActionID"
            ' Both values are bound as parameters, so the note text is sent as data and never
            ' becomes part of the SQL text.
            cmd.Parameters.AddWithValue("@Note", Note)
            cmd.Parameters.AddWithValue("@ClientActionID", ActionID)
            cmd.ExecuteNonQuery()

        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("Error", "Calendar_ImportUpdateNote", ex.Message)
        Finally
            Cn.Close()
            Cn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Fills a DataSet from proc_OLCalendarGetInfo. A connection failure shows a message box; a
    ''' query failure is logged and returns any tables filled so far.
    ''' </summary>
    Public Function Calendar_GetItemInfo(ByVal parameterCollection As SqlParameterCollection) As DataSet _
        Implements IOutlookDataProvider.Calendar_GetItemInfo
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim ds As DataSet = New DataSet()
        Dim Cs As String = AddinModule.s_ConnectionString
        Dim cn As SqlConnection = New SqlConnection(Cs)
        Try
            cn.Open()
        Catch ex As Exception
            MessageBox.Show("Could not connect to the Ixrenia database!" & vbCrLf & ex.Message, "Ixrenia",
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ds
        End Try
        Try
            Dim cmd As SqlCommand = New SqlCommand("proc_OLCalendarGetInfo", cn)
            cmd.CommandType = CommandType.StoredProcedure
            For Each PrmPair As SqlParameter In parameterCollection
                cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next

            da.SelectCommand = cmd
            da.Fill(ds)
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("Error", "Calendar_GetItemInfo", ex.Message)
        Finally
            cn.Close()
            cn.Dispose()
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Looks up one address through proc_OutlookGetSMPT and returns the first column of the first
    ''' row. The result is "" when the procedure returns no rows, any number of tables other than
    ''' one, or an error.
    ''' </summary>
    Public Function Email_SMTPAddressLook(EmailAddressParameter As SqlParameter) As String _
        Implements IOutlookDataProvider.Email_SMTPAddressLook
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim ds As DataSet = New DataSet()
        Dim ReturnValue As String = ""
        Dim Cs As String = AddinModule.s_ConnectionString
        Dim cn As SqlConnection = New SqlConnection(Cs)
        Try

            Dim cmd As SqlCommand = New SqlCommand("proc_OutlookGetSMPT", cn)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.AddWithValue(EmailAddressParameter.ParameterName, EmailAddressParameter.Value)
            da.SelectCommand = cmd
            ' The connection is never opened explicitly: SqlDataAdapter.Fill opens a closed
            ' connection itself and closes it again when done.
            da.Fill(ds)
            If ds.Tables.Count = 1 Then
                If ds.Tables(0).Rows.Count > 0 Then

                    ' A DBNull in that first column makes CStr throw, which is logged and leaves
                    ' "".
                    ReturnValue = CStr(ds.Tables(0).Rows(0).Item(0))
                End If
            End If
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("Error", "Email_SMTPAddressLook", ex.Message)
        Finally
            cn.Close()
        End Try

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Executes proc_OutlookInsertSMPT with the caller's parameters. Errors, including a connection
    ''' failure, are swallowed without a log entry.
    ''' </summary>
    Public Sub Email_SMTPAddressAdd(ByVal parameterCollection As SqlParameterCollection) _
        Implements IOutlookDataProvider.Email_SMTPAddressAdd
        Dim Cs As String = AddinModule.s_ConnectionString
        Dim cn As SqlConnection = New SqlConnection(Cs)
        Try
            cn.Open()
            Dim cmd As SqlCommand = New SqlCommand("proc_OutlookInsertSMPT", cn)
            cmd.CommandType = CommandType.StoredProcedure
            For Each PrmPair As SqlParameter In parameterCollection
                cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next
            cmd.ExecuteNonQuery()
        Catch ex As Exception
        Finally
            cn.Close()
        End Try
    End Sub

    Public Sub Email_FixNullEmails_NotFound(ByVal parameterCollection As SqlParameterCollection) _
        Implements IOutlookDataProvider.Email_FixNullEmails_NotFound

    End Sub

    Public Function Email_FixNullEmails(ByVal parameterCollection As SqlParameterCollection) As DataSet _
        Implements IOutlookDataProvider.Email_FixNullEmails
        Return New DataSet
    End Function

    Public Function Email_HandeledInCloud(ActionID As Long, EmailID As Long) As Boolean _
        Implements IOutlookDataProvider.Email_HandeledInCloud
        Return False
    End Function

    Public Sub Email_Stream(FileName As String, fileFullName As String) Implements IOutlookDataProvider.Email_Stream

    End Sub

    ''' <summary>
    ''' Returns the templates produced by spGetActionTemplates, which takes no parameters.
    ''' </summary>
    Public Function Calendar_FillActionTemplates() As DataSet Implements IOutlookDataProvider.Calendar_FillActionTemplates
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim ds As DataSet = New DataSet()
        Dim cmd As SqlCommand = Nothing
        Dim cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)
        Try
            cn.Open()
        Catch ex As Exception
            MessageBox.Show("Could not connect to the Ixrenia database!" & vbCrLf & ex.Message, "Ixrenia",
                MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return ds
        End Try

        Try
            cmd = New SqlCommand("spGetActionTemplates", cn)
            cmd.CommandType = CommandType.StoredProcedure
            da.SelectCommand = cmd
            da.Fill(ds)

        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("Error", "Calendar_FillActionTemplates", ex.Message)
            ' Unlike the other members, a failed query is both logged and shown to the user, and
            ' it reuses the connection-failure text even though the connection opened.
            MessageBox.Show("Could not connect to the Ixrenia database!" & vbCrLf & ex.Message, "Ixrenia",
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cn.Close()
            cn.Dispose()
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Builds the attachment map through one of two helpers chosen by the shared Outlook version
    ''' string. Both options are read from the AddinModule settings s_SaveEmbeddedAttachments and
    ''' s_UseAttachmentHiddenFlag.
    ''' </summary>
    Public Function HandleThisEmail_Attachments(item As Outlook._MailItem, SaveEmbedded As Boolean,
                                                UseAttachmentHiddenFlag As Boolean) As Dictionary(Of Integer, String) _
        Implements IOutlookDataProvider.HandleThisEmail_Attachments
        Dim AttachList As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
        ' Only the exact text "2003" selects clsMAPI; any other value, including an empty one,
        ' uses clsPropAccessor.
        If AddinModule.s_OutlookVersionYear = "2003" Then
            Dim MAPI As clsMAPI = New clsMAPI()
            AttachList = MAPI.HandleEmail_AttachmentFileName(item, AddinModule.s_SaveEmbeddedAttachments, AddinModule.s_UseAttachmentHiddenFlag)
        Else
            Dim prop As New clsPropAccessor
            AttachList = prop.HandleEmail_AttachmentFileName(item, AddinModule.s_SaveEmbeddedAttachments, AddinModule.s_UseAttachmentHiddenFlag)
        End If
        Return AttachList
    End Function

    Public Function Calendar_GetAppointmentOwner(item As Outlook.AppointmentItem) As String _
        Implements IOutlookDataProvider.Calendar_GetAppointmentOwner
        Return ""
    End Function

    Public Sub Calendar_AddExtendedProperty(ByRef item As Outlook.AppointmentItem, PropName As String,
                                            PropValue As Long) Implements IOutlookDataProvider.Calendar_AddExtendedProperty

    End Sub

    Public Function Calendar_GetExtendedProperty(item As Outlook.AppointmentItem, PropName As String) As Long _
        Implements IOutlookDataProvider.Calendar_GetExtendedProperty


    End Function

    ''' <summary>
    ''' Executes proc_OutlookContactsSyncDelete with the caller's parameters. Every error is
    ''' swallowed and nothing is logged.
    ''' </summary>
    Public Sub Contacts_RunImportDelete(ByVal parameterCollection As SqlParameterCollection) _
        Implements IOutlookDataProvider.Contacts_RunImportDelete
        Dim Cs As String = AddinModule.s_ConnectionString
        Dim cn As SqlConnection = New SqlConnection(Cs)
        Try
            cn.Open()
            Dim cmd As SqlCommand = New SqlCommand("proc_OutlookContactsSyncDelete", cn)
            cmd.CommandType = CommandType.StoredProcedure
            For Each PrmPair As SqlParameter In parameterCollection
                cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next
            cmd.ExecuteNonQuery()

        Catch ex As Exception
        Finally
            cn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The number of parameters the caller supplies picks the statement to run against
    ''' tblOutlookListFolders, so the count and names must match the chosen SQL.
    ''' </summary>
    Public Sub Contacts_BuildFoldersProgress(ByVal parameterCollection As SqlParameterCollection) _
        Implements IOutlookDataProvider.Contacts_BuildFoldersProgress
        Dim Cs As String = AddinModule.s_ConnectionString
        Dim cn As SqlConnection = New SqlConnection(Cs)
        Try
            Dim sql As String = ""
            cn.Open()
            ' One parameter (@EmpID) deletes that employee's rows, two (@EmpID, @Path) update the
            ' path and three add @DefaultItemType for an insert. Any other count leaves sql empty,
            ' so ExecuteNonQuery throws and the error is swallowed.
            If parameterCollection.Count = 1 Then
                sql = "delete from tblOutlookListFolders WHERE EmpID = @EmpID"
            ElseIf parameterCollection.Count = 3 Then
                sql = "Insert Into tblOutlookListFolders (EmpID, DefaultItemType, Path) Values (@EmpID, @DefaultItemType, @Path)"
            ElseIf parameterCollection.Count = 2 Then
                sql = "update tblOutlookListFolders set Path = @Path Where EmpID = @EmpID"
            End If

            Dim cmd As SqlCommand = New SqlCommand(sql, cn)
            cmd.CommandType = CommandType.Text

            For Each PrmPair As SqlParameter In parameterCollection
                cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next
            cmd.ExecuteNonQuery()

        Catch ex As Exception

        Finally
            cn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Runs proc_OutlookBuildFolders once folder building has finished; errors are swallowed with
    ''' no log entry.
    ''' </summary>
    Public Sub Contacts_BuildfoldersComplete(ByVal parameterCollection As SqlParameterCollection) _
        Implements IOutlookDataProvider.Contacts_BuildfoldersComplete
        Dim Cs As String = AddinModule.s_ConnectionString
        Dim cn As SqlConnection = New SqlConnection(Cs)
        Try
            cn.Open()
            Dim cmd As SqlCommand = New SqlCommand("proc_OutlookBuildFolders", cn)
            cmd.CommandType = CommandType.StoredProcedure
            For Each PrmPair As SqlParameter In parameterCollection
                cmd.Parameters.AddWithValue(PrmPair.ParameterName, PrmPair.Value)
            Next
            cmd.ExecuteNonQuery()

        Catch ex As Exception

        Finally
            cn.Close()
        End Try

    End Sub

End Class
