' Serves an Outlook add-in's data-provider contract by forwarding most requests to a remote WCF
' service and keeping local state in a SQL Compact store. Callers pass SqlParameterCollection
' objects, FillParameterModel flattens them into SqlParameterModel arrays, and the lazily built
' WCFClient and WCFSteamClient channels send them together with the Sender model built from stored
' credentials. Sender and SenderCreds load a serialized SenderModel from local storage on first
' use, and WCFEndpoint then asks the service for the company's endpoint list and publishes it to
' shared AddinModule fields. Credential or security failures go through HandleException to
' HandleIncorrectUNP, which wipes the saved user, sets the AuthError status and tears down both
' channel factories, so later calls find no client. Email routing rules, the email-move queue, the
' retry list and a single-row cache live in local tables that the methods here read and write.
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.Net
Imports System.Windows.Forms
Imports PrivoRio.SRData

''' <summary>
''' Many public members catch and log their own exceptions and then return an empty DataSet, False,
''' 0 or Nothing. Callers therefore cannot always tell "no data" from "call failed"; Email_PrepSent
''' is the exception that marks its result with a DataSetName.
''' </summary>
Public Class EssentialsDataProvider
    Implements IOutlookDataProvider
    Private m_WCFEndpoint As String

    'ADX Messages
    Private Const WM_USER As Integer = &H400&  'WM_USER constant
    ''' <summary>
    ''' Posted to the add-in module window by HandleIncorrectUNP when credentials are rejected; the
    ''' module's message handler decides what the user sees.
    ''' </summary>
    Private Const WM_MYMESSAGES30 As Integer = WM_USER + 1030
    ''' <summary>
    ''' Posted by InitUser and by the WCFEndpoint lookup once an endpoint has been resolved and the
    ''' provider is Ready.
    ''' </summary>
    Private Const WM_MYMESSAGES31 As Integer = WM_USER + 1031

    ''' <summary>
    ''' Trimmed copy that holds only EmpID, OfficeID, SupportID and UIEmpID; this is the object sent
    ''' as Sender with service calls, so it carries no user name or password.
    ''' </summary>
    Private _senderModel As SenderModel = Nothing
    ''' <summary>
    ''' Full stored model, including the decrypted user name and password, used only to set channel
    ''' credentials. setSenderObjects fills both fields together.
    ''' </summary>
    Private _senderCreds As SenderModel = Nothing
    Private _Senderemailaddress As String
    ''' <summary>
    ''' Starts as Waiting, becomes Ready after a successful endpoint lookup or InitUser, and
    ''' AuthError after HandleIncorrectUNP. While it is AuthError, WCFClient and WCFSteamClient
    ''' build no new channels.
    ''' </summary>
    Private _status As DataProviderStatus = DataProviderStatus.Waiting

    ''' <summary>
    ''' Logs the error, then decides whether it is a credential failure. When an inner exception
    ''' with a message exists, only that inner message is tested for the two fixed phrases, and the
    ''' outer message is ignored. Without one, the outer message is tested for the case-sensitive
    ''' substring "security". For example, a fault whose inner message contains "Incorrect Username
    ''' or Password" triggers HandleIncorrectUNP, while a plain timeout with no inner exception is
    ''' only logged.
    ''' </summary>
    Sub HandleException(ByVal TheEvent As String, ByVal From As String, ByVal ex As System.Exception)
        Dim msg As String = ex.Message

        AddinModule.MyDebug.HandleLogMsg(TheEvent, From, msg)

        If Not ex.InnerException Is Nothing AndAlso Not ex.InnerException.Message Is Nothing Then
            If ex.InnerException.Message.Contains("Incorrect Username or Password") Or
                ex.InnerException.Message.Contains("At least one security token in the message could not be validated") Then
                HandleIncorrectUNP()
            End If
        Else
            If ex.Message.Contains("security") Then
                HandleIncorrectUNP()
            End If
        End If
    End Sub


#Region "InitDataProvider"

    ''' <summary>
    ''' Built from the named endpoint configuration in the application config file. WCFClient
    ''' replaces this factory with a fresh one that carries the stored credentials, and
    ''' HandleIncorrectUNP closes it.
    ''' </summary>
    Dim factory As ChannelFactory(Of IOutlookAddinData) = New ChannelFactory(Of IOutlookAddinData)("BasicHttpBinding_IOutlookAddinData")
    ''' <summary>
    ''' Streaming counterpart used for message uploads; WCFSteamClient rebuilds it in the same way
    ''' as the data factory.
    ''' </summary>
    Dim factoryStream As ChannelFactory(Of IOutlookAddinService) = New ChannelFactory(Of IOutlookAddinService)("BasicHttpBinding_IOutlookAddinService")

    ''' <summary>
    ''' Nullable so the version check runs once per instance; after the first read, the cached
    ''' answer is reused.
    ''' </summary>
    Private _isMinVersion As Boolean?
    Private ReadOnly Property IsMinVersion() As Boolean
        Get
            If Not _isMinVersion.HasValue Then
                ' Email_RoutingingRules returns an empty DataSet when this check fails, so local
                ' routing lookups are skipped on older versions.
                _isMinVersion = AddinModule.IsMinimumVersion("4.0.66.0")
            End If
            Return _isMinVersion.Value
        End Get
    End Property
    Public ReadOnly Property Status() As DataProviderStatus Implements IOutlookDataProvider.Status
        Get
            Return _Status
        End Get
    End Property

    ''' <summary>
    ''' True only when both the sent and the inbox handling settings are non-empty and differ from
    ''' "OFF" without regard to case. For example, Sent = "off" with any Inbox value gives False,
    ''' and an empty Inbox setting also gives False.
    ''' </summary>
    Public ReadOnly Property IsEmailCaptureEnabled() As Boolean Implements IOutlookDataProvider.IsEmailCaptureEnabled
        Get
            If Not String.IsNullOrEmpty(AddinModule.s_EmailHandlingSent) AndAlso AddinModule.s_EmailHandlingSent.ToUpper <> "OFF" AndAlso
                Not String.IsNullOrEmpty(AddinModule.s_EmailHandlingInbox) AndAlso AddinModule.s_EmailHandlingInbox.ToUpper <> "OFF" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Puts the provider into its signed-out state. The order matters: the endpoint is blanked
    ''' first so the next WCFEndpoint read queries the service again, dialogs that depend on the
    ''' connection are closed, the stored user is deleted, the auth flags are raised, and finally
    ''' both factories are torn down and the cached channels dropped. Once _status is AuthError, the
    ''' client properties return Nothing until something sets the status back.
    ''' </summary>
    Private Sub HandleIncorrectUNP()
        'Clear Globals
        AddinModule.s_WCFEndpoint = ""

        'Close any open dialogs
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList
            If frm.Name = "EssentialsOptions" Then
                frm.Close()
            End If
            If frm.Name = "frmCalendarManage" Then
                frm.Close()
            End If
            If frm.Name = "frmManual" Then
                frm.Close()
            End If
            If frm.Name = "frmMoveEmails" Then
                frm.Close()
            End If
        Next

        ' Removes the saved credentials, so Sender cannot be rebuilt from local storage until the
        ' user signs in again through InitUser.
        ClearSavedUser()
        AddinModule.s_WCFAuthError = True
        AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES30, IntPtr.Zero, IntPtr.Zero)
        _status = DataProviderStatus.AuthError

        ' Close and Abort each sit in their own Try so that a failure on one factory does not stop
        ' teardown of the other. Abort still runs when Close threw partway.
        Try
            factory.Close()
        Catch ex As Exception
        End Try
        Try
            factory.Abort()
        Catch ex As Exception
        End Try
        Try
            factoryStream.Close()
        Catch ex As Exception
        End Try
        Try
            factoryStream.Abort()
        Catch ex As Exception
        End Try

        ' Clearing the cached channels makes the client properties build new ones, with fresh
        ' credentials, once the status is no longer AuthError.
        m_WCFSteamClient = Nothing
        m_WCFClient = Nothing
    End Sub
    ''' <summary>
    ''' Blanking the shared endpoint first forces the WCFEndpoint getter to ask the service again,
    ''' because its lookup only runs when the field is empty or "invalid user". The shared status is
    ''' then set to Ready unconditionally, so this instance's _status is what records an
    ''' authentication failure.
    ''' </summary>
    Sub InitDataProvider() Implements IOutlookDataProvider.InitDataProvider
        'Re-Check End point
        AddinModule.s_WCFEndpoint = ""
        AddinModule.s_WCFEndpoint = WCFEndpoint

        AddinModule.s_AddinDataProviderStatus = DataProviderStatus.Ready
    End Sub
    ''' <summary>
    ''' Deletes the cached sender rows and the per-Outlook-profile registry key. Passing False to
    ''' DeleteSubKey means a missing key does not throw. Errors are logged and not rethrown, so
    ''' HandleIncorrectUNP carries on with its remaining steps.
    ''' </summary>
    Private Sub ClearSavedUser()
        Try
            Dim sqlData As New SQLCompact
            Dim parameterCollection = GetSqlParameterCollection
            sqlData.ExecuteSQL("delete from tblSenderContent", parameterCollection)
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKey("Software\OBFDataKey\" & AddinExpress.MSO.ADXAddinModule.CurrentInstance.OutlookProfileName, False)
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("Error", "ClearSavedUser", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Read by Email_Save when it records a handled email in tblHandleEmailMoves.
    ''' </summary>
    Public Property Senderemailaddress() As String Implements IOutlookDataProvider.Senderemailaddress
        Get
            Return _Senderemailaddress
        End Get
        Set(ByVal value As String)
            _Senderemailaddress = value
        End Set
    End Property
    Private Function FillParameterModel(ByVal parameterCollection As Data.SqlClient.SqlParameterCollection) As SRData.SqlParameterModel()
        Dim SqlParams(parameterCollection.Count - 1) As SRData.SqlParameterModel
        Try
            Dim i As Integer = 0
            For Each sqlParam As Data.SqlClient.SqlParameter In parameterCollection
                SqlParams(i) = New SRData.SqlParameterModel() With {.ParameterName = sqlParam.ParameterName, .ParameterValue = sqlParam.Value}
                i += 1
            Next
        Catch ex As Exception
            HandleException("Error", "FillParameterModel", ex)
        End Try
        Return SqlParams
    End Function
    Public Function AddinVersionCheck(ByVal parameterCollection As Data.SqlClient.SqlParameterCollection) As Data.DataSet Implements IOutlookDataProvider.AddinVersionCheck
        Dim result As New DataSet
        Try
            parameterCollection.AddWithValue("@UserID", Sender.EmpID)
            parameterCollection.AddWithValue("@CompanyID", Sender.OfficeID)
            Dim SqlParams As SRData.SqlParameterModel() = FillParameterModel(parameterCollection)
            If Not WCFClient Is Nothing Then
                result = WCFClient.AddinVersionCheck(SqlParams, Sender)
            End If
        Catch ex As Exception
            HandleException("Error", "AddinVersionCheck", ex)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Converts the single SqlParameter into the service's model. A result of False covers "not
    ''' found", "no client" and "call failed" alike.
    ''' </summary>
    Public Function ActionExists(ByVal ActionIDParameter As Data.SqlClient.SqlParameter) As Boolean Implements IOutlookDataProvider.ActionExists
        Dim result As Boolean = False
        Try
            Dim sqlParam As New SqlParameterModel
            sqlParam.ParameterName = ActionIDParameter.ParameterName
            sqlParam.ParameterValue = ActionIDParameter.Value
            If Not WCFClient Is Nothing Then
                result = WCFClient.ActionExists(sqlParam, Sender)
            End If
        Catch ex As Exception
            HandleException("Error", "ActionExists", ex)
        End Try
        Return result
    End Function
#End Region

#Region "Calendar"
    ''' <summary>
    ''' Builds a two-table DataSet for the calendar UI. "Categories" is added with no columns and
    ''' stays empty, and QuickTypeCategory is left Nothing on every row. Template rows map
    ''' templateID to QuickTypeID and templateName to QuickTypeName. If the service table lacks
    ''' those columns, the exception is logged and the partly built DataSet is returned.
    ''' </summary>
    Function Calendar_FillActionTemplates() As Data.DataSet Implements IOutlookDataProvider.Calendar_FillActionTemplates
        Dim result As New DataSet
        Try
            result.Tables.Add("Action Templates")
            result.Tables.Add("Categories")
            result.Tables("Action Templates").Columns.Add("QuickTypeCategory", GetType(String))
            result.Tables("Action Templates").Columns.Add("QuickTypeID", GetType(String))
            result.Tables("Action Templates").Columns.Add("QuickTypeName", GetType(String))

            Dim actionTemplateSet As DataSet = GetActionTemplates()
            If actionTemplateSet.Tables.Count > 0 Then
                If actionTemplateSet.Tables(0).Rows.Count > 0 Then
                    For Each Row As DataRow In actionTemplateSet.Tables(0).Rows
                        ' The Nothing in the first position fills QuickTypeCategory, because
                        ' values are matched to columns by position.
                        result.Tables("Action Templates").Rows.Add(Nothing, Row.Item("templateID"), Row.Item("templateName"))
                    Next
                End If
            End If
        Catch ex As Exception
            HandleException("Error", "Calendar_FillActionTemplates", ex)
        End Try
        Return result
    End Function


    ''' <summary>
    ''' Pass-through: the parameters are flattened and forwarded unchanged, and an empty DataSet
    ''' comes back when there is no client or the call fails.
    ''' </summary>
    Function Calendar_GetItemInfo(ByVal parameterCollection As Data.SqlClient.SqlParameterCollection) As Data.DataSet Implements IOutlookDataProvider.Calendar_GetItemInfo
        Dim result As New DataSet
        Try
            Dim SqlParams As SRData.SqlParameterModel() = FillParameterModel(parameterCollection)
            If Not WCFClient Is Nothing Then
                result = WCFClient.Calendar_GetItemInfo(SqlParams, Sender)
            End If
        Catch ex As Exception
            HandleException("Error", "Calendar_GetItemInfo", ex)
        End Try
        Return result
    End Function

    Function Calendar_Import(ByVal parameterCollection As SqlClient.SqlParameterCollection) As Data.DataSet Implements IOutlookDataProvider.Calendar_Import
        Dim result As New DataSet
        Try
            Dim SqlParams As SRData.SqlParameterModel() = FillParameterModel(parameterCollection)
            If Not WCFClient Is Nothing Then
                result = WCFClient.Calendar_Import(SqlParams, Sender)
            End If
        Catch ex As Exception
            HandleException("Error", "Calendar_Import", ex)
        End Try
        Return result
    End Function

    Sub Calendar_ImportUpdateNote(ByVal Note As String, ByVal ActionID As Long) Implements IOutlookDataProvider.Calendar_ImportUpdateNote
        Try
            Dim sqlParameterCollection = GetSqlParameterCollection()
            sqlParameterCollection.AddWithValue("@Note", Note)
            sqlParameterCollection.AddWithValue("@ClientActionID", ActionID)
            If Not WCFClient Is Nothing Then
                WCFClient.Calendar_ImportUpdateNote(FillParameterModel(sqlParameterCollection), Sender)
            End If
        Catch ex As Exception
            HandleException("Error", "Calendar_ImportUpdateNote", ex)
        End Try
    End Sub

    Sub Calendar_RecreateDeletedAppt(ByVal parameterCollection As SqlClient.SqlParameterCollection) Implements IOutlookDataProvider.Calendar_RecreateDeletedAppt

    End Sub

    Sub Calendar_ResetAppointment(ByVal parameterCollection As SqlClient.SqlParameterCollection) Implements IOutlookDataProvider.Calendar_ResetAppointment

    End Sub
#End Region

#Region "Email"
    Function Email_BuildClientFolders() As Data.DataSet Implements IOutlookDataProvider.Email_BuildClientFolders

    End Function

    Sub Email_DeleteAttachments(ByVal EmailAttachIDParameter As Data.SqlClient.SqlParameter) Implements IOutlookDataProvider.Email_DeleteAttachments

    End Sub

    ''' <summary>
    ''' Copies the caller's parameter name and value into a fresh collection, which leaves the
    ''' caller's SqlParameter object untouched. The data comes from the service's Email_GetInfo
    ''' operation.
    ''' </summary>
    Public Function Email_GetClientInfo(ByVal ClientActionIDParameter As Data.SqlClient.SqlParameter) As Data.DataSet Implements IOutlookDataProvider.Email_GetClientInfo
        Dim result As New DataSet
        Try
            Dim sqlParameterCollection = GetSqlParameterCollection
            sqlParameterCollection.AddWithValue(ClientActionIDParameter.ParameterName, ClientActionIDParameter.Value)
            Dim SqlParams As SRData.SqlParameterModel() = FillParameterModel(sqlParameterCollection)
            If Not WCFClient Is Nothing Then
                result = WCFClient.Email_GetInfo(SqlParams, Sender)
            End If
        Catch ex As Exception
            HandleException("Error", "Email_GetClientInfo", ex)
        End Try
        Return result
    End Function

    Public Function Email_IsSingleEmailOnAction(ByVal ActionIDParameter As SqlClient.SqlParameter) As Integer Implements IOutlookDataProvider.Email_IsSingleEmailOnAction
        ' The number of emails on the action: the rows the cloud lists for it.
        Dim result As Integer = 0
        Try
            If Not WCFClient Is Nothing Then
                ' The name is fixed to @ActionID whatever the caller's parameter is called. This
                ' is the same service operation ManageEmail_Load uses, but here nothing is written
                ' to tblCache.
                Dim ds As DataSet = WCFClient.ManageEmail_Load(New SqlParameterModel With {.ParameterName = "@ActionID", .ParameterValue = ActionIDParameter.Value}, Sender)
                ' For example, a first table with one row returns 1; a response with no tables, a
                ' missing client or a failure returns 0.
                If ds.Tables.Count > 0 Then result = ds.Tables(0).Rows.Count
            End If
        Catch ex As Exception
            HandleException("Error", "Email_IsSingleEmailOnAction", ex)
        End Try
        Return result
    End Function

    Public Function Email_MoveAttachments(ByVal EmailAttachIDParameter As Data.SqlClient.SqlParameter) As String Implements IOutlookDataProvider.Email_MoveAttachments

    End Function

    Sub Email_MoveToNewAction(ByVal parameterCollection As SqlClient.SqlParameterCollection) Implements IOutlookDataProvider.Email_MoveToNewAction
        Try
            If Not WCFClient Is Nothing Then
                WCFClient.Email_MoveToNewAction(FillParameterModel(parameterCollection), Sender)
            End If
        Catch ex As Exception
            HandleException("Error", "Email_MoveToNewAction", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the client action for an outgoing email before it is saved. Its DataSetName tells
    ''' the caller the outcome: "ERROR" when the service call or the folder GUID parse failed,
    ''' "PASS" after a successful call, and the DataSet default name when no client existed. On
    ''' success with rows, the first cell is taken as the client action ID, and a placeholder row
    ''' with EmailID -1 is written to tblHandleEmailMoves for Email_Save to update later.
    ''' </summary>
    Public Function Email_PrepSent(ByVal parameterCollection As SqlClient.SqlParameterCollection) As Data.DataSet Implements IOutlookDataProvider.Email_PrepSent
        Dim result As New DataSet
        Dim local As New SQLCompact
        Dim tempFolderID As String = AddinModule.s_EmailHandlingSent
        Try
            Dim clientActionID As Long = 0
            Dim SqlParams(0) As SrData.SqlParameterModel
            Dim ErrorFound As Boolean = False
            For Each par As Data.SqlClient.SqlParameter In parameterCollection
                ' When both match names are present, the later one in collection order wins. When
                ' neither is present, slot 0 stays Nothing.
                If par.ParameterName = "@PrivateEmailAddToMatch" Or par.ParameterName = "@PrivateEmailToMatch" Then
                    SqlParams(0) = New SRData.SqlParameterModel() With {.ParameterName = "@Email", .ParameterValue = par.Value}
                End If
            Next
            If Not WCFClient Is Nothing Then
                'Try first server
                Try
                    ' Guid.Parse runs inside this inner Try, so an unparsable sent-handling
                    ' setting is reported as "ERROR" rather than reaching the outer handler. True
                    ' and 0 are passed where Email_Save passes False and the real action ID.
                    result = WCFClient.HandelEmailAction(SqlParams, Sender, True, 0, "", Guid.Parse(tempFolderID))
                    result.DataSetName = "PASS"
                Catch ex As Exception
                    HandleException("Error", "Email_PrepSent WCFClient", ex)
                    ErrorFound = True
                End Try
            End If

            If ErrorFound Then
                result.DataSetName = "ERROR"
            Else
                If result.Tables.Count > 0 AndAlso result.Tables(0).Rows.Count > 0 Then
                    clientActionID = result.Tables(0).Rows(0)(0)
                    'Do any needed updates
                    Dim sqlParameterCollection = GetSqlParameterCollection()
                    ' EmailID -1 marks the row as a placeholder; Email_Save's sent-items update
                    ' looks for exactly "EmailID=-1 AND ActionID=@ClientActionIDNew".
                    sqlParameterCollection.AddWithValue("@EmailID", -1)
                    sqlParameterCollection.AddWithValue("@ClientActionIDNew", clientActionID)
                    sqlParameterCollection.AddWithValue("@InFolder", "SentItems")
                    sqlParameterCollection.AddWithValue("@SentOn", Date.Now)
                    Dim insert As String = "Insert Into tblHandleEmailMoves (ActionID, InFolder, SentOn, EmailID)"
                    insert += " Values (@ClientActionIDNew, @InFolder, @SentOn, @EmailID)"
                    local.ExecuteSQL(insert, sqlParameterCollection)
                End If
            End If
        Catch ex As Exception
            HandleException("Error", "Email_PrepSent", ex)
        End Try
        Return result
    End Function

    Private Function CreateInSQLParameter(ByVal prefix As String, ByVal listofstrings As String) As SqlClient.SqlParameterCollection
        Dim collection = GetSqlParameterCollection
        Dim i As Integer = 0
        For Each str As String In listofstrings.Split(";")
            collection.AddWithValue("@" & prefix & i.ToString, str)
            i += 1
        Next
        Return collection
    End Function
    Private Function BuildInWhereStatement(pars As SqlClient.SqlParameterCollection) As String
        Dim t As String = ""
        Dim d As String = ""
        For Each p As SqlClient.SqlParameter In pars
            t += d & p.ParameterName
            d = ", "
        Next
        Return t
    End Function
    ''' <summary>
    ''' Uploads the entire local routing-rule table to the service as a DataSet, with no filtering
    ''' by employee.
    ''' </summary>
    Sub Email_RoutingingRulesArchive() Implements IOutlookDataProvider.Email_RoutingingRulesArchive
        Dim result As New DataSet
        Dim local As New SQLCompact
        Try
            result = local.GetDataSet("SELECT * from tblOutlookEmailRouter", Nothing)
            If Not WCFClient Is Nothing Then
                WCFClient.Email_RoutingingRulesArchive(result, Sender)
            End If
        Catch ex As Exception
            HandleException("Error", "Email_RoutingingRulesArchive", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Refreshes the local route-to-client list from the service. The local table is cleared and
    ''' refilled only when the response has rows, so an empty or failed response keeps the existing
    ''' entries. The service's UIRecordID becomes the local RouteToClientID.
    ''' </summary>
    Sub Email_RoutingingRulesGetRouteToClient() Implements IOutlookDataProvider.Email_RoutingingRulesGetRouteToClient
        Dim result As New DataSet
        Dim local As New SQLCompact
        Try
            Dim sqlParamers = GetSqlParameterCollection
            sqlParamers.AddWithValue("@EmpID", Sender.UIEmpID)
            If Not WCFClient Is Nothing Then
                result = WCFClient.Email_RoutingingRulesGetRouteToClient(FillParameterModel(sqlParamers), Sender)
            End If

            If result.Tables.Count > 0 AndAlso result.Tables(0).Rows.Count > 0 Then
                Dim insert As String = "Insert Into tblOutlookRouteToClient (RouteToClientID, RecordName)"
                insert += " Values (@RouteToClientID, @RecordName)"
                ' The delete runs after the service call succeeds and before the inserts, so a
                ' failure during the inserts can leave the table partly filled.
                local.ExecuteSQL("delete from tblOutlookRouteToClient", Nothing)
                For Each row As DataRow In result.Tables(0).Rows
                    Dim parameterCollection = GetSqlParameterCollection
                    parameterCollection.AddWithValue("@RouteToClientID", row("UIRecordID"))
                    parameterCollection.AddWithValue("@RecordName", row("RecordName"))
                    local.ExecuteSQL(insert, parameterCollection)
                Next
            End If
        Catch ex As Exception
            HandleException("Error", "Email_RoutingingRulesGetRouteToClient", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Picks at most one local routing rule for an email, in a fixed order of precedence. A BlockCC
    ''' rule matching any CC address wins first, then any rule whose address matches the email
    ''' address, then the first RouteBySubject rule that has search words. Each query uses Top 1,
    ''' and the method returns as soon as one query yields a row.
    ''' </summary>
    Function Email_RoutingingRules(ByVal parameterCollection As Data.SqlClient.SqlParameterCollection) As Data.DataSet Implements IOutlookDataProvider.Email_RoutingingRules
        If Not IsMinVersion Then Return New DataSet
        Dim result As New DataSet
        Try
            Dim CC As String = ""
            Dim EmailAddress As String = ""
            For Each par As Data.SqlClient.SqlParameter In parameterCollection
                ' These names are matched without the "@" prefix, unlike most other parameter
                ' lookups here. A missing value stays "", which yields an IN list holding only an
                ' empty string.
                If par.ParameterName = "CC" Then
                    CC = par.Value
                End If
                If par.ParameterName = "EmailAddress" Then
                    EmailAddress = par.Value
                End If
            Next
            ' The numbered parameter collections feed both the IN list text and the query
            ' parameters, so the names in the SQL and in the collection stay in step.
            Dim CCParameter = CreateInSQLParameter("CC", CC)
            Dim EmailAddressParameter = CreateInSQLParameter("EmailAddress", EmailAddress)

            Dim select0 As String = "SELECT Top 1 EmpID, RouteToClientID, RouteType, EmailAddress, SearchWords, LastWordBeforePhone"
            Dim fromBlockCC As String = " FROM tblOutlookEmailRouter Where EmailAddress in (" + BuildInWhereStatement(CCParameter) + ") And RouteType = 'BlockCC'"
            Dim fromNormal As String = " FROM tblOutlookEmailRouter Where EmailAddress in (" + BuildInWhereStatement(EmailAddressParameter) + ")"
            Dim fromsubject As String = " FROM tblOutlookEmailRouter Where RouteType = 'RouteBySubject' And SearchWords is not null"
            Dim sqlLocal As New SQLCompact

            'Look for block cc
            Dim result1 As DataSet = sqlLocal.GetDataSet(select0 + fromBlockCC, CCParameter)
            If result1.Tables.Count > 0 AndAlso result1.Tables(0).Rows.Count > 0 Then
                result = result1
                Return result
            End If

            'Look for normal 
            Dim result2 As DataSet = sqlLocal.GetDataSet(select0 + fromNormal, EmailAddressParameter)
            If result2.Tables.Count > 0 AndAlso result2.Tables(0).Rows.Count > 0 Then
                result = result2
                Return result
            End If

            ' The subject query does not look at the email's subject; it returns the first
            ' RouteBySubject row with its SearchWords, without comparing them to anything.
            Dim result3 As DataSet = sqlLocal.GetDataSet(select0 + fromsubject, Nothing)
            If result3.Tables.Count > 0 AndAlso result3.Tables(0).Rows.Count > 0 Then
                result = result3
                Return result
            End If
        Catch ex As Exception
            HandleException("Error", "Email_RoutingingRules", ex)
        End Try
        Return result
    End Function

    Function Email_RoutingRulesLookPhone(ByVal parameterCollection As Data.SqlClient.SqlParameterCollection) As Data.DataSet Implements IOutlookDataProvider.Email_RoutingRulesLookPhone

    End Function

    Sub Email_RoutingRulesAddNew(ByVal parameterCollection As SqlClient.SqlParameterCollection) Implements IOutlookDataProvider.Email_RoutingRulesAddNew

    End Sub

    Sub Email_RoutingingRulesInsertRouteToClient(ByVal clientName As String, ByVal clientID As Long) Implements IOutlookDataProvider.Email_RoutingingRulesInsertRouteToClient
        Dim result As New DataSet
        Dim local As New SQLCompact
        Try
            Dim insert As String = "Insert Into tblOutlookRouteToClient (RouteToClientID, RecordName)"
            insert += " Values (@RouteToClientID, @RecordName)"
            Dim parameterCollection = GetSqlParameterCollection
            parameterCollection.AddWithValue("@RouteToClientID", clientID.ToString)
            result = local.GetDataSet("Select RouteToClientID From tblOutlookRouteToClient Where RouteToClientID = @RouteToClientID", parameterCollection)
            If result.Tables.Count > 0 AndAlso result.Tables(0).Rows.Count = 0 Then
                parameterCollection.AddWithValue("@RecordName", clientName)
                'Insert
                local.ExecuteSQL(insert, parameterCollection)
            End If
        Catch ex As Exception
            HandleException("Error", "Email_RoutingingRulesInsertRouteToClient", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the rule grid from local data. The CASE turns each RouteType into readable text, and
    ''' the LEFT OUTER JOIN keeps rules that have no matching client row. Because the CASE has no
    ''' ELSE, a RouteType not listed produces NULL in [Routing Rules].
    ''' </summary>
    Function Email_RoutingRulesLoadGrid(ByVal parameterCollection As Data.SqlClient.SqlParameterCollection) As Data.DataSet Implements IOutlookDataProvider.Email_RoutingRulesLoadGrid
        Dim result As New DataSet
        Dim local As New SQLCompact
        Try
            Dim select0 As String = "SELECT tblOutlookEmailRouter.RouteID, tblOutlookEmailRouter.EmpID, tblOutlookEmailRouter.RouteToClientID, tblOutlookEmailRouter.RouteType, "
            select0 += " tblOutlookEmailRouter.EmailAddress, tblOutlookEmailRouter.SearchWords, tblOutlookEmailRouter.LastWordBeforePhone, "
            select0 += " tblOutlookEmailRouter.EffectiveDate AS Effective, "
            select0 += " CASE RouteType WHEN 'BlockDomain' THEN 'Block Domain ' + tblOutlookEmailRouter.EmailAddress WHEN 'BlockAddress' THEN 'Block Address ' + tblOutlookEmailRouter.EmailAddress"
            select0 += " WHEN 'RouteByAddress' THEN 'Route Emails From Address ' + tblOutlookEmailRouter.EmailAddress + ' To ' + RecordName WHEN 'RouteByDomain' THEN 'Route Emails From Domain '"
            select0 += " + tblOutlookEmailRouter.EmailAddress + ' To ' + RecordName WHEN 'RouteBySubject' THEN 'Route Emails Containing ' + SearchWords + ' To ' + RecordName WHEN 'RoutePhone'"
            select0 += " THEN 'Route Phone Messages From ' + tblOutlookEmailRouter.EmailAddress + '  With Last Word Before Phone Number As ' + LastWordBeforePhone WHEN 'BlockCC'"
            select0 += " THEN 'Block Emails That You Are Copied On' END AS [Routing Rules], RecordName as ClientName"
            select0 += " FROM tblOutlookEmailRouter LEFT OUTER JOIN"
            select0 += " tblOutlookRouteToClient ON tblOutlookEmailRouter.RouteToClientID = tblOutlookRouteToClient.RouteToClientID"
            result = local.GetDataSet(select0, Nothing)
        Catch ex As Exception
            HandleException("Error", "Email_RoutingRulesLoadGrid", ex)
        End Try
        Return result
    End Function

    Sub Email_RoutingRulesIDU(ByVal parameterCollection As Data.SqlClient.SqlParameterCollection) Implements IOutlookDataProvider.Email_RoutingRulesIDU
        Try
            Dim Command As String = ""
            For Each par As Data.SqlClient.SqlParameter In parameterCollection
                If par.ParameterName = "@Command" Then
                    Command = par.Value
                    Exit For
                End If
            Next
            Dim result As String = ""
            If Command = "insert" Then
                result = "Insert Into tblOutlookEmailRouter (RouteType, RouteToClientID, EmailAddress, SearchWords, LastWordBeforePhone, EmpID)"
                result += " Values (@RouteType, @RouteToClientID, @EmailAddress, @SearchWords, @LastWordBeforePhone, @EmpID)"
            ElseIf Command = "delete" Then
                result = "Delete tblOutlookEmailRouter Where RouteID = @RouteID"
            ElseIf Command = "update" Then
                result = "Update tblOutlookEmailRouter Set RouteToClientID = @RouteToClientID, EmailAddress = @EmailAddress, SearchWords = @SearchWords, LastWordBeforePhone = @LastWordBeforePhone Where RouteID = @RouteID"
            End If
            If result <> "" Then
                Dim local As New SQLCompact
                local.ExecuteSQL(result, parameterCollection)
            End If
        Catch ex As Exception
            HandleException("Error", "Email_RoutingRulesIDU", ex)
        End Try
    End Sub

    Public Function Email_RoutingRulesEmailUsedInRoute(ByVal parameterCollection As Data.SqlClient.SqlParameterCollection) As Object Implements IOutlookDataProvider.Email_RoutingRulesEmailUsedInRoute
        Dim result As New DataSet
        Dim local As New SQLCompact
        Try
            Dim select0 As String = "SELECT CASE RouteType WHEN 'BlockDomain' THEN 'Block Domain ' + tblOutlookEmailRouter.EmailAddress WHEN 'BlockAddress' THEN 'Block Address ' + tblOutlookEmailRouter.EmailAddress"
            select0 += " WHEN 'RouteByAddress' THEN 'Route Emails From Address ' + tblOutlookEmailRouter.EmailAddress + ' To ' + RecordName  WHEN 'RouteByDomain' THEN 'Route Emails From Domain '"
            select0 += " + tblOutlookEmailRouter.EmailAddress + ' To ' + RecordName  WHEN 'RouteBySubject' THEN 'Route Emails Containing ' + tblOutlookEmailRouter.SearchWords + ' To '"
            select0 += " + RecordName  WHEN 'RoutePhone' THEN 'Route Phone Messages From ' + tblOutlookEmailRouter.EmailAddress + '  With Last Word Before Phone Number As ' + tblOutlookEmailRouter.LastWordBeforePhone"
            select0 += " ELSE '' END AS [Routing Rules]"
            select0 += " FROM  tblOutlookEmailRouter LEFT OUTER JOIN"
            select0 += " tblOutlookRouteToClient ON tblOutlookEmailRouter.RouteToClientID = tblOutlookRouteToClient.RouteToClientID"
            select0 += " WHERE (tblOutlookEmailRouter.EmailAddress = @EmailAddress) AND (tblOutlookEmailRouter.RouteID <> @RouteID) AND (tblOutlookEmailRouter.EmpID = @EmpID)"
            result = local.GetDataSet(select0, parameterCollection)
        Catch ex As Exception
            HandleException("Error", "Email_RoutingRulesEmailUsedInRoute", ex)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Returns the retry queue that Email_Save fills when a service save fails; IsInboxItem tells
    ''' which folder the entry came from.
    ''' </summary>
    Function HandleMissedEmails() As Data.DataSet Implements IOutlookDataProvider.HandleMissedEmails
        Dim result As New DataSet
        Dim local As New SQLCompact
        Try
            Dim select0 As String = "Select EntryID, IsInboxItem, EmailAddress From tblRehandleEmail"
            result = local.GetDataSet(select0, Nothing)
        Catch ex As Exception
            HandleException("Error", "HandleMissedEmails", ex)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Deletes one retry entry per ID with its own statement. There is no Try here, so a database
    ''' error reaches the caller, and entries deleted before the error stay deleted.
    ''' </summary>
    Sub MissedEmailsCleanup(ids As List(Of String)) Implements IOutlookDataProvider.MissedEmailsCleanup
        Dim local As New SQLCompact
        For Each id As String In ids
            Dim sql As String = "Delete tblRehandleEmail Where EntryID = @EntryID"
            Dim SqlParameters = GetSqlParameterCollection
            SqlParameters.AddWithValue("@EntryID", id)
            local.ExecuteSQL(sql, SqlParameters)
        Next
    End Sub


    ''' <summary>
    ''' Saves one email through the service and records the outcome locally. parameterCollection
    ''' supplies the manual client, the action and the Outlook entry ID. paramatersLocal supplies
    ''' the match address and folder, and later becomes the parameter set for the
    ''' tblHandleEmailMoves statement. On a service failure the entry ID is queued in
    ''' tblRehandleEmail. On success with a non-null EmailID, the move row is written and any queued
    ''' retry for that entry is removed.
    ''' </summary>
    Function Email_Save(ByVal parameterCollection As Data.SqlClient.SqlParameterCollection,
                        ByVal paramatersLocal As Data.SqlClient.SqlParameterCollection) As Data.DataSet Implements IOutlookDataProvider.Email_Save
        Dim result As New DataSet
        Dim lSql As New SQLCompact
        Dim SqlParams(2) As SrData.SqlParameterModel
        Dim tempFolderID As Object = Guid.Empty
        Dim entryID As String = ""
        Dim OutFolder As String = ""
        Dim ErrorFound As Boolean = False
        Try
            '"@ClientIDManual"
            '"@ClientActionID",
            '@EntryID,
            '"@InFolder" = "SentItems" or "Inbox"
            Dim clientID As Long = 0
            Dim clientActionID As Long = 0
            For Each par As Data.SqlClient.SqlParameter In parameterCollection
                If par.ParameterName = "@ClientIDManual" Then
                    ' Only positive values are kept; zero, negative or Nothing leave the ID at 0,
                    ' and 0 is what the service receives.
                    If Not par.Value Is Nothing AndAlso par.Value > 0 Then
                        clientID = par.Value
                    End If
                ElseIf par.ParameterName = "@ClientActionID" Then
                    If Not par.Value Is Nothing AndAlso par.Value > 0 Then
                        clientActionID = par.Value
                    End If
                ElseIf par.ParameterName = "@EntryID" Then
                    entryID = par.Value
                End If
            Next
            For Each par As Data.SqlClient.SqlParameter In paramatersLocal
                If par.ParameterName = "@PrivateEmailAddToMatch" Then
                    SqlParams(0) = New SRData.SqlParameterModel() With {.ParameterName = "@Email", .ParameterValue = par.Value}
                End If
                If par.ParameterName = "@InFolder" Then
                    ' "SentItems" selects the sent-handling folder GUID; any other @InFolder value
                    ' selects the inbox GUID and records the folder as "Inbox".
                    If par.Value = "SentItems" Then
                        tempFolderID = AddinModule.s_EmailHandlingSent
                        OutFolder = "SentItems"
                    Else
                        tempFolderID = AddinModule.s_EmailHandlingInbox
                        OutFolder = "Inbox"
                    End If
                End If
            Next
            SqlParams(1) = New SRData.SqlParameterModel() With {.ParameterName = "@ClientActionID", .ParameterValue = clientActionID}
            SqlParams(2) = New SRData.SqlParameterModel() With {.ParameterName = "@ClientID", .ParameterValue = clientID}

            If Not WCFClient Is Nothing Then
                'Try first server
                Try
                    ' The Stopwatch starts just before the first trace, so "pre" reads about 0 and
                    ' "post" gives the duration of the service call in milliseconds.
                    Dim sw = New Stopwatch
                    sw.Start()
                    Trace.WriteLine("   HandleThisEmail WCFClient pre: " & sw.ElapsedMilliseconds)
                    result = WCFClient.HandelEmailAction(SqlParams, Sender, False, clientActionID, entryID, Guid.Parse(tempFolderID))
                    Trace.WriteLine("   HandleThisEmail WCFClient post: " & sw.ElapsedMilliseconds)
                Catch ex As Exception
                    HandleException("Error", "Email_Save WCFClient", ex)
                    ErrorFound = True
                End Try

                If ErrorFound Then
                    ' Queues the entry only once; RetryEmailEntryIDEsists stops a second failure
                    ' for the same entry from adding a duplicate row.
                    If lSql.RetryEmailEntryIDEsists(entryID) = False Then
                        'store uploaded email id, so skip in sent or inbox future scans
                        Dim InSent As Boolean = If(OutFolder <> "SentItems", True, False)
                        Dim insData As String = "Insert Into tblRehandleEmail (EntryID, IsInboxItem, EmailAddress)"
                        insData += " Values (@EntryID, @IsInboxItem, @PrivateEmailAddToMatch)"
                        Dim SqlParams2 = GetSqlParameterCollection
                        SqlParams2.AddWithValue("@PrivateEmailAddToMatch", SqlParams(0).ParameterValue)
                        SqlParams2.AddWithValue("@IsInboxItem", InSent)
                        SqlParams2.AddWithValue("@EntryID", entryID)
                        lSql.ExecuteSQL(insData, SqlParams2)
                    End If
                ElseIf result.Tables.Count > 0 AndAlso result.Tables(0).Rows.Count > 0 AndAlso Not IsDBNull(result.Tables(0).Rows(0)("EmailID")) Then

                    ' The statement below also names @EmpID, @ReceivedOn, @InFolder and @SentOn,
                    ' which must already be in paramatersLocal from the caller.
                    paramatersLocal.AddWithValue("@EmailID", result.Tables(0).Rows(0)("EmailID"))
                    paramatersLocal.AddWithValue("@ClientActionIDNew", result.Tables(0).Rows(0)("ClientActionID"))
                    paramatersLocal.AddWithValue("@ClientID", result.Tables(0).Rows(0)("ClientID"))
                    paramatersLocal.AddWithValue("@Senderemailaddress", Senderemailaddress)
                    paramatersLocal.AddWithValue("@EntryID", entryID)
                    If paramatersLocal.Contains("@PrivateEmailAddToMatch") Then
                        paramatersLocal.RemoveAt("@PrivateEmailAddToMatch")
                    End If
                    Dim insData As String = "Insert Into tblHandleEmailMoves (EmailID, ActionID, ClientID, EmpID, ReceivedOn, InFolder, SentOn, Senderemailaddress, EntryID)"
                    insData += " Values (@EmailID, @ClientActionIDNew, @ClientID, @EmpID, @ReceivedOn, @InFolder, @SentOn, @Senderemailaddress, @EntryID)"
                    ' For sent items whose action already has a row, Email_PrepSent's EmailID -1
                    ' placeholder is filled in instead of inserting a second row. Inbox items
                    ' always take the insert path.
                    If OutFolder = "SentItems" Then
                        If lSql.EmailExists(result.Tables(0).Rows(0)("ClientActionID")) Then
                            insData = "Update tblHandleEmailMoves set EmailID=@EmailID, ClientID=@ClientID, EmpID=@EmpID, ReceivedOn=@ReceivedOn, InFolder=@InFolder, SentOn=@SentOn, Senderemailaddress=@Senderemailaddress Where EmailID=-1 AND ActionID=@ClientActionIDNew"
                        End If
                    End If
                    lSql.ExecuteSQL(insData, paramatersLocal)

                    ' The retry entry is removed after a successful save, so an email that failed
                    ' earlier and now succeeds drops out of HandleMissedEmails.
                    Dim sqlDelete As String = "Delete tblRehandleEmail Where EntryID = @EntryID"
                    Dim SqlParameters = GetSqlParameterCollection
                    SqlParameters.AddWithValue("@EntryID", entryID)
                    lSql.ExecuteSQL(sqlDelete, SqlParameters)
                End If
            End If
        Catch ex As Exception
            HandleException("Error", "Email_Save", ex)
        End Try
        Return result
    End Function

    Sub Email_FixNullEmails_NotFound(ByVal parameterCollection As Data.SqlClient.SqlParameterCollection) Implements IOutlookDataProvider.Email_FixNullEmails_NotFound

        Try
            If Not WCFClient Is Nothing Then
                Dim ParametersWCF = FillParameterModel(parameterCollection)
                WCFClient.Email_FixNullEmails_NotFound(ParametersWCF, Sender)
            End If
        Catch ex As Exception
            HandleException("Error", "Email_FixNullEmails_NotFound", ex)
        End Try
    End Sub

    Function Email_FixNullEmails(ByVal parameterCollection As Data.SqlClient.SqlParameterCollection) As Data.DataSet Implements IOutlookDataProvider.Email_FixNullEmails
        Dim result As New DataSet
        Try
            If Not WCFClient Is Nothing Then
                Dim ParametersWCF = FillParameterModel(parameterCollection)
                result = WCFClient.Email_FixNullEmails(ParametersWCF, Sender)
            End If
        Catch ex As Exception
            HandleException("Error", "Email_FixNullEmails", ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Records that an email/action pair was handled on the service side. The first call for a pair
    ''' inserts a skip row, deletes the pending move row and returns True. Later calls find the skip
    ''' row and return False. Both statements reuse the same parameter collection.
    ''' </summary>
    Function Email_HandeledInCloud(ByVal ActionID As Long, ByVal EmailID As Long) As Boolean Implements IOutlookDataProvider.Email_HandeledInCloud
        Dim result As Boolean = False
        Try
            Dim sql As New SQLCompact
            Dim select0 As String = "Select EmailID, ActionID from tblCorrespondenceWizardSkipStream Where EmailID = @EmailID And ActionID = @ActionID"
            Dim SqlParameters = GetSqlParameterCollection
            SqlParameters.AddWithValue("@EmailID", EmailID)
            SqlParameters.AddWithValue("@ActionID", ActionID)
            Dim dsExists = sql.GetDataSet(select0, SqlParameters)
            If dsExists.Tables.Count > 0 AndAlso dsExists.Tables(0).Rows.Count = 0 Then
                'handle
                sql.ExecuteSQL("Insert Into tblCorrespondenceWizardSkipStream (ActionID, EmailID) Values (@ActionID, @EmailID)", SqlParameters)
                sql.ExecuteSQL("Delete tblHandleEmailMoves Where ActionID = @ActionID And EmailID = @EmailID", SqlParameters)
                result = True
            End If

        Catch ex As Exception
            HandleException("Error", "Email_HandeledInCloud", ex)
        End Try

        Return result
    End Function
    Delegate Sub EmailStream_Thread(ByVal FileName As String, ByVal fileFullName As String)

    ''' <summary>
    ''' Uploads one saved .msg file that has a pending row in tblHandleEmailMoves. The email ID
    ''' comes from the file name, for example "Upload\123.msg" gives 123. Integer.Parse means a name
    ''' that is not a 32-bit number throws, and that error is logged. When no move row exists, the
    ''' file is deleted without an upload.
    ''' </summary>
    Sub Email_Stream(ByVal FileName As String, ByVal fileFullName As String) Implements IOutlookDataProvider.Email_Stream
        Try
            If My.Computer.FileSystem.FileExists(fileFullName) = False Then Exit Sub
            Dim sql As New SQLCompact
            Dim newEmailID As Long = Integer.Parse(Replace(FileName, "Upload\", "").Replace(".msg", ""))
            Dim select0 As String = "Select EmailID, ActionID, ClientID, EmpID, InFolder, ReceivedOn, SentOn, Senderemailaddress  from tblHandleEmailMoves Where EmailID = @EmailID"
            Dim SqlParameters = GetSqlParameterCollection
            SqlParameters.AddWithValue("@EmailID", newEmailID)
            Dim RowsToMove As DataSet = sql.GetDataSet(select0, SqlParameters)

            If RowsToMove.Tables.Count > 0 AndAlso RowsToMove.Tables(0).Rows.Count > 0 Then
                Dim rowModel As EmailMsgModel = New EmailMsgModel()
                ' A null ReceivedOn means a sent item, so SentOn is used instead; only one of the
                ' two timestamps is set, converted to UTC.
                If RowsToMove.Tables(0).Rows(0).Item("ReceivedOn") Is DBNull.Value Then
                    rowModel.SentOn = DateTime.Parse(RowsToMove.Tables(0).Rows(0).Item("SentOn").ToString()).ToUniversalTime()
                Else
                    rowModel.ReceivedOn = DateTime.Parse(RowsToMove.Tables(0).Rows(0).Item("ReceivedOn").ToString()).ToUniversalTime()
                End If
                Dim officeID = Sender.OfficeID
                Dim empid = Sender.EmpID
                Dim UIEMPID = Sender.UIEmpID
                rowModel.ActionID = RowsToMove.Tables(0).Rows(0).Item("ActionID")
                rowModel.ClientID = RowsToMove.Tables(0).Rows(0).Item("ClientID")
                rowModel.senderemailaddress = RowsToMove.Tables(0).Rows(0).Item("Senderemailaddress")
                ' EmpID is filled from UIEmpID, not from Sender.EmpID.
                rowModel.EmpID = UIEMPID
                rowModel.InFolder = RowsToMove.Tables(0).Rows(0).Item("InFolder")
                rowModel.sender = Sender
                rowModel.EmailID = newEmailID

                Dim uploaded = False
                ' Up to eight attempts, each opening a fresh read-only stream for the upload. Exit
                ' For ends the loop after a successful call, and also when no stream client
                ' exists, in which case uploaded stays False.
                For i As Integer = 0 To 7
                    Try
                        Using stream As IO.FileStream = New IO.FileStream(fileFullName,
                                                                          IO.FileMode.Open,
                                                                          IO.FileAccess.Read,
                                                                          IO.FileShare.Read)
                            rowModel.FileByteStream = stream
                            If Not WCFSteamClient Is Nothing Then
                                WCFSteamClient.UploadEmailMsg(rowModel)
                                uploaded = True
                            End If
                            Exit For
                        End Using
                    Catch eTimeout As System.TimeoutException
                        AddinModule.MyDebug.HandleLogMsg("ERROR", "Email_Stream client TimeoutException", eTimeout.Message & vbCrLf & eTimeout.StackTrace)
                    Catch eFault As System.ServiceModel.FaultException
                        AddinModule.MyDebug.HandleLogMsg("ERROR", "Email_Stream client FaultException", eFault.Message & vbCrLf & eFault.StackTrace)
                    Catch WcfEx As System.ServiceModel.CommunicationException
                        AddinModule.MyDebug.HandleLogMsg("ERROR", "Email_Stream client CommunicationException", WcfEx.Message & vbCrLf & WcfEx.StackTrace)
                        If TypeOf WcfEx.InnerException Is WebException Then
                            Dim httpWEx As HttpWebResponse = TryCast(CType(WcfEx.InnerException, WebException).Response, HttpWebResponse)
                            Dim responseData As String = String.Empty
                            If Not httpWEx Is Nothing Then
                                ' An HTTP 404 on the upload is treated as an oversize message: the
                                ' user is told, the move row is deleted and the file removal is
                                ' attempted. The loop then stops, so no further attempts are made.
                                If (httpWEx.StatusCode = HttpStatusCode.NotFound) Then
                                    MessageBox.Show("Email exceeds allowable size and cannot be uploaded.",
                                                    "Ixrenia", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Select0 = "Delete From tblHandleEmailMoves where EmailID=@EmailID"
                                    sql.ExecuteSQL(Select0, SqlParameters)
                                    Try
                                        My.Computer.FileSystem.DeleteFile(fileFullName)
                                    Catch ex As Exception
                                        'memory still open
                                    End Try
                                    Exit For
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        AddinModule.MyDebug.HandleLogMsg("ERROR", "Email_Stream client", ex.Message & vbCrLf & ex.StackTrace)
                    End Try
                Next

                ' A successful upload stamps the row with a new GUID in userState and the file
                ' path, then UploadComplete runs CleanupOldMsgs. That deletes the files of every
                ' stamped row, this one included, while the rows themselves stay in the table.
                If uploaded Then
                    Dim tempGUID = Guid.NewGuid()
                    Select0 = "Update tblHandleEmailMoves set userState=@userState, FileName=@FileName Where EmailID=@EmailID"
                    SqlParameters.AddWithValue("@userState", tempGUID)
                    SqlParameters.AddWithValue("@FileName", fileFullName)
                    sql.ExecuteSQL(Select0, SqlParameters)
                    UploadComplete(tempGUID, Nothing)
                End If
            Else
                My.Computer.FileSystem.DeleteFile(fileFullName)
            End If
        Catch ex As Exception
            AddinModule.MyDebug.HandleError(ex, "Email_Stream")
            AddinModule.MyDebug.HandleLogMsg("ERROR", "Email_Stream", ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    Public Function Email_SaveAttachments(ByVal parameterCollection As SqlClient.SqlParameterCollection) As String Implements IOutlookDataProvider.Email_SaveAttachments
        Return String.Empty
    End Function
    Public Sub Email_SMTPAddressAdd(ByVal parameterCollection As SqlClient.SqlParameterCollection) Implements IOutlookDataProvider.Email_SMTPAddressAdd
        Dim local As New SQLCompact
        local.ExecuteSQL("Insert Into tblSMTPLookup (SMTPAddress, ExchangeAddress) Values (@SMPTAdd, @ExAdd)", parameterCollection)
    End Sub
    Public Function Email_SMTPAddressLook(ByVal EmailAddressParameter As SqlClient.SqlParameter) As String Implements IOutlookDataProvider.Email_SMTPAddressLook
        Dim result As String = ""
        Dim local As New SQLCompact
        Dim parameterCollection = GetSqlParameterCollection
        parameterCollection.AddWithValue(EmailAddressParameter.ParameterName, EmailAddressParameter.Value)
        Dim resTable As DataSet = local.GetDataSet("Select SMTPAddress From tblSMTPLookup Where ExchangeAddress = @Address", parameterCollection)
        If resTable.Tables.Count > 0 AndAlso resTable.Tables(0).Rows.Count > 0 Then
            result = resTable.Tables(0).Rows(0).Item(0)
        End If
        Return result
    End Function
    Public Function GetCalendarFolderPath(ByVal parameterCollection As SqlClient.SqlParameterCollection) As String Implements IOutlookDataProvider.GetCalendarFolderPath

    End Function

#End Region

#Region "ManageEmail"

    ''' <summary>
    ''' Reading this can load the sender from local storage through Sender. It is True when a sender
    ''' model exists and the status is not AuthError.
    ''' </summary>
    Public ReadOnly Property IsAuthorized As Boolean Implements IOutlookDataProvider.IsAuthorized
        Get
            Dim result As Boolean = False
            If Not Sender Is Nothing Then
                result = True
            End If
            If result AndAlso _status = DataProviderStatus.AuthError Then
                result = False
            End If

            Return result
        End Get
    End Property


    Public ReadOnly Property GetProviderName As String Implements IOutlookDataProvider.GetProviderName
        Get
            Return "Essentials"
        End Get
    End Property

    ''' <summary>
    ''' SqlParameterCollection has no public constructor, so reflection invokes its non-public
    ''' parameterless instance constructor. Each read returns a new, empty collection that belongs
    ''' to no command.
    ''' </summary>
    Public ReadOnly Property GetSqlParameterCollection As Data.SqlClient.SqlParameterCollection Implements IOutlookDataProvider.GetSqlParameterCollection
        Get
            Return GetType(Data.SqlClient.SqlParameterCollection).GetConstructor(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, Nothing, Type.EmptyTypes, Nothing).Invoke(Nothing)
        End Get
    End Property

    Public Function HandleThisEmail_Attachments(ByVal item As Outlook._MailItem, SaveEmbedded As Boolean, UseAttachmentHiddenFlag As Boolean) As Dictionary(Of Integer, String) Implements IOutlookDataProvider.HandleThisEmail_Attachments

    End Function

    Public Sub ManageEmail_CleanUp(ByVal parameterCollection As Data.SqlClient.SqlParameterCollection, ActionID As Long, DeletedFromAction As Boolean) Implements IOutlookDataProvider.ManageEmail_CleanUp
        Try
            Dim DataParams As SqlParameterModel() = FillParameterModel(parameterCollection)
            If Not WCFClient Is Nothing Then
                WCFClient.ManageEmail_CleanUp(DataParams, Sender)
            End If
        Catch ex As Exception
            HandleException("Error", "ManageEmail_CleanUp", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads an action's emails from the service. When the response has more than one table, the
    ''' second table is written as XML into tblCache, replacing any earlier row, for
    ''' ManageEmail_Load_NoData to read back.
    ''' </summary>
    Public Function ManageEmail_Load(ByVal ActionIDParameter As Data.SqlClient.SqlParameter) As Data.DataSet Implements IOutlookDataProvider.ManageEmail_Load
        Dim result As New DataSet
        Try
            Dim sqlParam As New SqlParameterModel
            sqlParam.ParameterName = ActionIDParameter.ParameterName
            sqlParam.ParameterValue = ActionIDParameter.Value
            If Not WCFClient Is Nothing Then
                result = WCFClient.ManageEmail_Load(sqlParam, Sender)
                If result.Tables.Count > 1 Then
                    Dim delete As String = "Delete from tblCache"
                    Dim sql As New SQLCompact
                    sql.ExecuteSQL(delete, Nothing)

                    Dim sw As New System.IO.StringWriter
                    result.Tables(1).WriteXml(sw)
                    Dim SqlParameters = GetSqlParameterCollection
                    SqlParameters.AddWithValue("@Cache", sw.ToString)
                    delete = "Insert Into tblCache (Cache) values (@Cache)"
                    sql.ExecuteSQL(delete, SqlParameters)
                End If
            End If
        Catch ex As Exception
            HandleException("Error", "ManageEmail_Load", ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Reads back the table cached by ManageEmail_Load, or returns a DataSet holding one empty
    ''' "NoData" table when the cache is empty. The cache is deleted afterwards, so a second call
    ''' returns "NoData". WriteXml was called without a schema, so ReadXml infers the columns and
    ''' typed values come back as text.
    ''' </summary>
    Public Function ManageEmail_Load_NoData(ByVal ActionIDParameter As Data.SqlClient.SqlParameter) As Data.DataSet Implements IOutlookDataProvider.ManageEmail_Load_NoData
        Dim result As New DataSet
        Try

            Dim select0 As String = "Select * from tblCache"
            Dim sql As New SQLCompact
            Dim dtBack As DataSet = sql.GetDataSet(select0, Nothing)
            If dtBack.Tables.Count > 0 AndAlso dtBack.Tables(0).Rows.Count > 0 Then
                Dim back As String = dtBack.Tables(0).Rows(0)(0)
                Dim reader2 As New System.IO.StringReader(back)
                result.ReadXml(reader2)
            Else
                result.Tables.Add("NoData")
            End If
            select0 = "Delete from tblCache"
            sql.ExecuteSQL(select0, Nothing)
        Catch ex As Exception
            HandleException("Error", "ManageEmail_Load_NoData", ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Starts as True and keeps that value when there is no client or the call throws, so only the
    ''' service itself can return False.
    ''' </summary>
    Public Function ManageEmail_MoveConfirm(ByVal parameterCollection As Data.SqlClient.SqlParameterCollection) As Boolean Implements IOutlookDataProvider.ManageEmail_MoveConfirm
        Dim result As Boolean = True
        Try
            Dim SqlParams As SqlParameterModel() = FillParameterModel(parameterCollection)
            If Not WCFClient Is Nothing Then
                result = WCFClient.ManageEmail_MoveConfirm(SqlParams, Sender)
            End If
        Catch ex As Exception
            HandleException("Error", "ManageEmail_MoveConfirm", ex)
        End Try
        Return result
    End Function

    Public Function ManageEmail_MoveToExistingAction(ByVal parameterCollection As Data.SqlClient.SqlParameterCollection) As Boolean Implements IOutlookDataProvider.ManageEmail_MoveToExistingAction
        ' Returns False when the call failed, and True when it ran or no client was available.
        Dim result As Boolean = True
        Try
            Dim SqlParams As SqlParameterModel() = FillParameterModel(parameterCollection)
            If Not WCFClient Is Nothing Then
                WCFClient.ManageEmail_MoveToExistingAction(SqlParams, Sender)
            End If
        Catch ex As Exception
            HandleException("Error", "ManageEmail_MoveToExistingAction", ex)
            result = False
        End Try
        Return result
    End Function

    Public Function ManageEmail_MoveToNewAction(ByVal parameterCollection As Data.SqlClient.SqlParameterCollection) As Long Implements IOutlookDataProvider.ManageEmail_MoveToNewAction
        Dim result As Long = 0
        Try
            Dim tempGuid = Guid.Parse(AddinModule.s_EmailHandlingInbox)
            ' Flattened before the loop, so @PrivateInOrOut is forwarded to the service as well.
            Dim SqlParams As SqlParameterModel() = FillParameterModel(parameterCollection)

            For Each par As Data.SqlClient.SqlParameter In parameterCollection
                If par.ParameterName = "@PrivateInOrOut" AndAlso par.Value = "OUT" Then
                    tempGuid = Guid.Parse(AddinModule.s_EmailHandlingSent)
                End If
            Next
            If Not WCFClient Is Nothing Then
                Dim ds As DataSet = WCFClient.ManageEmail_MoveToNewAction(SqlParams, Sender, tempGuid)
                If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                    result = ds.Tables(0).Rows(0)(0)
                End If
            End If
        Catch ex As Exception
            HandleException("Error", "ManageEmail_MoveToNewAction", ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Removes an email from its action, first asking the service whether the action could be
    ''' deleted along with it. When ActionCount is 1 and LinkedCount is 0, the user is asked to
    ''' confirm. Parameter names here have no "@" prefix. It returns True after the removal call;
    ''' with no client or on failure, Return Nothing yields False.
    ''' </summary>
    Public Function ManageEmail_RemoveFromAction(ByVal EmailIDParameter As Data.SqlClient.SqlParameter) As Boolean Implements IOutlookDataProvider.ManageEmail_RemoveFromAction
        Try
            Dim da As SqlClient.SqlParameterCollection = AddinModule.DataProvider.GetSqlParameterCollection
            da.AddWithValue("EmailID", EmailIDParameter.Value)
            Dim SqlParamsClean As SqlParameterModel() = FillParameterModel(da)
            Dim DeleteAction As Boolean = False
            If Not WCFClient Is Nothing Then
                Dim ds As DataSet = WCFClient.ManageEmail_CleanUpCanDelete(SqlParamsClean, Sender)
                If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 _
                    AndAlso ds.Tables(0).Rows(0).Item("ActionCount") = 1 _
                    AndAlso ds.Tables(0).Rows(0).Item("LinkedCount") = 0 Then
                    If MessageBox.Show("Would you like to delete the action?", "Ixrenia", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        DeleteAction = True
                    End If
                End If
                da.AddWithValue("DeleteAction", DeleteAction)
                ' Flattened again so DeleteAction, added after the first flatten, is included in
                ' the removal request.
                Dim SqlParams As SqlParameterModel() = FillParameterModel(da)
                WCFClient.MangeEmail_RemoveFromAction(SqlParams, Sender)
                Return True
            End If
        Catch ex As Exception
            HandleException("Error", "ManageEmail_RemoveFromAction", ex)
        End Try
        Return Nothing
    End Function

    Public Function SeachForClient(ByVal parameterCollection As Data.SqlClient.SqlParameterCollection) As Data.DataSet Implements IOutlookDataProvider.SeachForClient
        Dim result As DataSet = New DataSet()
        Try
            Dim SqlParams As SRData.SqlParameterModel() = FillParameterModel(parameterCollection)
            If Not WCFClient Is Nothing Then
                result = WCFClient.SeachForClient(SqlParams, Sender)
            End If
        Catch ex As Exception
            HandleException("Error", "SeachForClient", ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Both branches set True, so the duplex channel state does not change the outcome; only the
    ''' shared auth-error flag turns the result False.
    ''' </summary>
    Public Function TestDBConnection(ByVal ShowMsg As Boolean) As Boolean Implements IOutlookDataProvider.TestDBConnection
        Dim result As Boolean = False
        'Check WCF Channel
        If Not DuplexSyncProxy.ChannelIsOpen Then
            result = True
        Else
            result = True
        End If
        If AddinModule.s_WCFAuthError Then
            result = False
        End If
        Return result
    End Function

    Public Function ViewItemInHost(ByVal PathOrURL As String, ByVal OpeningArgs As String) As Boolean Implements IOutlookDataProvider.ViewItemInHost
        Helpers.LaunchBrowser(PathOrURL)
    End Function

#End Region

#Region "Calendar Info"
    ''' <summary>
    ''' Each calendar helper creates a new clsPropAccessor per call and returns its result
    ''' unchanged.
    ''' </summary>
    Public Function Calendar_GetAppointmentOwner(ByVal item As Outlook.AppointmentItem) As String Implements IOutlookDataProvider.Calendar_GetAppointmentOwner
        Dim pa As New clsPropAccessor
        Return pa.GetAppointmentOwner(item)
    End Function

    Public Sub Calendar_AddExtendedProperty(ByRef item As Outlook.AppointmentItem, ByVal PropName As String, ByVal PropValue As Long) Implements IOutlookDataProvider.Calendar_AddExtendedProperty
        Dim pa As New clsPropAccessor
        pa.AddAppointmentExtendedProperty(item, PropName, PropValue)
    End Sub
    Public Function Calendar_GetExtendedProperty(ByVal item As Outlook.AppointmentItem, ByVal PropName As String) As Long Implements IOutlookDataProvider.Calendar_GetExtendedProperty
        Dim pa As New clsPropAccessor
        Return pa.GetAppointmentExtendedProperty(item, PropName)
    End Function

    Public Sub Contacts_RunImportDelete(ByVal parameterCollection As Data.SqlClient.SqlParameterCollection) Implements IOutlookDataProvider.Contacts_RunImportDelete
        Try
            If Not WCFClient Is Nothing Then
                Dim local As New SQLCompact
                Dim cT = parameterCollection.Count
                Dim data(cT) As SqlParameterModel
                Dim i As Integer = 0
                Dim CurrentEmpID As Guid = Guid.Parse(local.GetOptionValue("EmpIDGuid", Guid.Empty.ToString))
                ' Read before the upload, so rows added later with a higher TableTS are not
                ' touched by the statements below.
                Dim tableTS As Long = local.GetLastSyncTableTS
                For Each sqlParam As Data.SqlClient.SqlParameter In parameterCollection
                    Dim paramName = sqlParam.ParameterName
                    If paramName = "@TS" Then
                        paramName = "@LastSyncTS"
                        data(i) = New SRData.SqlParameterModel() With {.ParameterName = paramName, .ParameterValue = sqlParam.Value}
                    ElseIf paramName = "@EmpID" Then
                        data(i) = New SRData.SqlParameterModel() With {.ParameterName = paramName, .ParameterValue = CurrentEmpID}
                    Else
                        data(i) = New SRData.SqlParameterModel() With {.ParameterName = sqlParam.ParameterName, .ParameterValue = sqlParam.Value}
                    End If
                    i += 1
                Next
                Dim lastEmailTS As Long = local.GetLastEmalTableTS
                data(cT) = New SRData.SqlParameterModel() With {.ParameterName = "@LastEmailTS", .ParameterValue = lastEmailTS}

                WCFClient.UpdateLastTS(data, Sender)

                'Processed | Delete
                Dim parameterCollection2 = GetSqlParameterCollection
                parameterCollection2.AddWithValue("@TS", tableTS)
                ' Rows at or below tableTS are marked processed, and rows strictly below it are
                ' deleted. For example, with tableTS = 50, rows 40, 50 and 60 end as: 40 deleted,
                ' 50 kept and processed, 60 untouched.
                local.ExecuteSQL("Update tblOutlookContactsSync Set Processed = 1 Where TableTS <= @TS", parameterCollection2)
                local.ExecuteSQL("Delete From tblOutlookContactsSync Where TableTS < @TS", parameterCollection2)

            End If
        Catch ex As Exception
            HandleException("Error", "Contacts_RunImportDelete", ex)
        End Try
    End Sub

    Public Sub Contacts_BuildFoldersProgress(ByVal parameterCollection As Data.SqlClient.SqlParameterCollection) Implements IOutlookDataProvider.Contacts_BuildFoldersProgress
        Try
            Dim local As New SQLCompact
            Dim insert As String = ""
            If parameterCollection.Count > 2 Then
                local.ExecuteSQL("Delete from tblOutlookListFolders", Nothing)
                insert = "Insert Into tblOutlookListFolders (EmpID, DefaultItemType, Path) Values (@EmpID, @DefaultItemType, @Path)"
            ElseIf parameterCollection.Count = 2 Then
                insert = "update tblOutlookListFolders set Path = @Path Where EmpID = @EmpID"
            Else
                Exit Sub
            End If
            local.ExecuteSQL(insert, parameterCollection)
        Catch ex As Exception
            HandleException("Error", "Contacts_BuildFoldersProgress", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a full folder row without clearing the table, so it adds to whatever rows the
    ''' progress calls left.
    ''' </summary>
    Public Sub Contacts_BuildfoldersComplete(ByVal parameterCollection As Data.SqlClient.SqlParameterCollection) Implements IOutlookDataProvider.Contacts_BuildfoldersComplete
        Try
            Dim local As New SQLCompact
            Dim insert As String = "INSERT INTO tblOutlookListFolders (EmpID, Path, StoreID, FolderID, DefaultItemType, NonJXClientsCount, JXClientsCount)"
            insert += " Values(@EmpID, @Path, @StoreID, @FolderID, @DefaultItemType, @NonJXClientsCount, @JXClientsCount)"
            local.ExecuteSQL(insert, parameterCollection)
        Catch ex As Exception
            HandleException("Error", "Contacts_BuildfoldersComplete", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Sends selected local options to the service by attaching them to Sender. Only the six listed
    ''' option names with non-null name and value are copied; others are skipped. Options goes on
    ''' the shared trimmed model, so later calls that send Sender carry these options too. There is
    ''' no Try, so database or service errors reach the caller.
    ''' </summary>
    Public Sub OptionsToCloud() Implements IOutlookDataProvider.OptionsToCloud
        If Not WCFClient Is Nothing Then
            Dim options = New List(Of AddinOptionModel)
            Dim select0 As String = "Select OptionValue, OptionName from tblOptions"
            Dim dt As New DataSet
            Dim local As New SQLCompact
            dt = local.GetDataSet(select0, Nothing)
            If dt.Tables.Count > 0 AndAlso dt.Tables(0).Rows.Count > 0 Then
                For Each row As DataRow In dt.Tables(0).Rows
                    If Not row.Item("OptionName") Is DBNull.Value AndAlso Not row.Item("OptionValue") Is DBNull.Value Then
                        Dim rowModel = New AddinOptionModel
                        Select Case row.Item("OptionName")
                            Case "EmailHandling"
                                rowModel.OptionName = row.Item("OptionName")
                                rowModel.OptionValue = row.Item("OptionValue")
                                options.Add(rowModel)
                            Case "EmailHandlingInbox"
                                rowModel.OptionName = row.Item("OptionName")
                                rowModel.OptionValue = row.Item("OptionValue")
                                options.Add(rowModel)
                            Case "EmailHandlingSent"
                                rowModel.OptionName = row.Item("OptionName")
                                rowModel.OptionValue = row.Item("OptionValue")
                                options.Add(rowModel)
                            Case "FolderPath"
                                rowModel.OptionName = row.Item("OptionName")
                                rowModel.OptionValue = row.Item("OptionValue")
                                options.Add(rowModel)
                            Case "FolderEID"
                                rowModel.OptionName = row.Item("OptionName")
                                rowModel.OptionValue = row.Item("OptionValue")
                                options.Add(rowModel)
                            Case "FolderStoreID"
                                rowModel.OptionName = row.Item("OptionName")
                                rowModel.OptionValue = row.Item("OptionValue")
                                options.Add(rowModel)
                        End Select
                    End If
                Next
                Sender.Options = options.ToArray
                WCFClient.SaveOptions(Sender)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Deletes uploaded message files first, then has SQLCompact write the configuration file.
    ''' </summary>
    Public Sub OptionsToFile() Implements IOutlookDataProvider.OptionsToFile
        CleanupOldMsgs()
        Dim sql As New SQLCompact
        sql.BuildConfigurationFile()
    End Sub
    ''' <summary>
    ''' The signature matches AsyncCompletedEventHandler. Email_Stream calls it directly with the
    ''' new GUID as sender, and both arguments are ignored.
    ''' </summary>
    Private Sub UploadComplete(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        CleanupOldMsgs()
    End Sub
    Public Sub ClearEmailMoveTable()
        Dim sql As New SQLCompact()
        Dim SqlParameters = GetSqlParameterCollection
        ' The condition matches rows with and without a userstate, so every row of the table is
        ' deleted.
        Dim clause = "Delete from tblHandleEmailMoves where userstate is null or userstate is not null"
        sql.ExecuteSQL(clause, SqlParameters)
    End Sub
    ''' <summary>
    ''' Deletes the .msg files of rows stamped by Email_Stream but leaves the rows in place. A file
    ''' that cannot be deleted is skipped. A userState that is not a GUID makes Guid.Parse throw,
    ''' which ends the loop silently in the outer handler.
    ''' </summary>
    Private Sub CleanupOldMsgs()
        Try
            Dim sql As New SQLCompact
            Dim select0 As String = "Select FileName, userState From tblHandleEmailMoves Where userState IS NOT NULL"
            Dim SqlParameters = GetSqlParameterCollection
            Dim DtResult As DataSet = sql.GetDataSet(select0, SqlParameters)
            If DtResult.Tables.Count > 0 AndAlso DtResult.Tables(0).Rows.Count > 0 Then
                For Each row As DataRow In DtResult.Tables(0).Rows
                    Dim fullname As String = row.Item(0)
                    Dim TempGuid = Guid.Parse(row.Item(1).ToString)
                    If My.Computer.FileSystem.FileExists(fullname) Then
                        Try
                            My.Computer.FileSystem.DeleteFile(fullname)
                        Catch ex As Exception
                        End Try
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Lists rows whose upload has not been stamped yet, grouped by folder through the ORDER BY.
    ''' Errors yield an empty DataSet.
    ''' </summary>
    Public Function GetNullUserStateEmails() As DataSet
        Dim result As New DataSet
        Try
            Dim sql As New SQLCompact
            Dim select0 As String = "Select EmailID, ActionID, InFolder From tblHandleEmailMoves Where userState IS NULL Order By InFolder"
            Dim SqlParameters = GetSqlParameterCollection
            result = sql.GetDataSet(select0, SqlParameters)


        Catch ex As Exception
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Deletes the row only while its userState is still null, so rows already stamped by a
    ''' successful upload are kept.
    ''' </summary>
    Public Sub ClearNullUserState(ByVal EmailID As Long, ByVal ActionID As Long)
        Try
            Dim sql As New SQLCompact
            Dim select0 As String = "Delete From tblHandleEmailMoves Where EmailID = @EmailId and ActionID = @ActionID And Userstate is null"
            Dim SqlParameters = GetSqlParameterCollection
            SqlParameters.AddWithValue("@EmailId", EmailID)
            SqlParameters.AddWithValue("@ActionID", ActionID)
            sql.ExecuteSQL(select0, SqlParameters)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Loaded on first read. When no sender is stored it stays Nothing, and every later read
    ''' queries local storage again.
    ''' </summary>
    Public ReadOnly Property SenderCreds As SenderModel
        Get
            If _senderCreds Is Nothing Then
                setSenderObjects()
            End If
            Return _senderCreds
        End Get
    End Property
    ''' <summary>
    ''' The trimmed model is replaced only when stored credentials exist; otherwise _senderModel
    ''' keeps whatever value it had before.
    ''' </summary>
    Private Sub setSenderObjects()
        _senderCreds = GetSenderFromSystem()
        If Not _senderCreds Is Nothing Then
            _senderModel = New SenderModel()
            _senderModel.EmpID = _senderCreds.EmpID
            _senderModel.OfficeID = _senderCreds.OfficeID
            _senderModel.SupportID = _senderCreds.SupportID
            _senderModel.UIEmpID = _senderCreds.UIEmpID
        End If
    End Sub
    Public ReadOnly Property Sender As SenderModel
        Get
            If _senderModel Is Nothing Then
                setSenderObjects()
            End If
            Return _senderModel
        End Get
    End Property

    ''' <summary>
    ''' The serializer writes into the memory stream, which is rewound so the reader reads the
    ''' written XML back as a string.
    ''' </summary>
    Private Function Serialize(Of T)(ByVal obj As T) As String
        Dim xml As String
        Using ms As New IO.MemoryStream()
            Using reader As New IO.StreamReader(ms)
                Dim ser As New Runtime.Serialization.DataContractSerializer(GetType(T))
                ser.WriteObject(ms, obj)
                ms.Position = 0
                xml = reader.ReadToEnd()
            End Using
        End Using
        Return xml
    End Function

    ''' <summary>
    ''' The stored XML holds the user name and password encrypted with the model's AuthToken; both
    ''' are decrypted here. Empty storage returns Nothing.
    ''' </summary>
    Private Function GetSenderFromSystem() As SenderModel
        Dim result As SenderModel = Nothing
        Dim senderXml As String
        Dim sqldata As New SQLCompact
        senderXml = sqldata.GetSender()
        If Not String.IsNullOrEmpty(senderXml) Then
            result = DeserializeObject(Of SenderModel)(senderXml)
            result.UserName = JxEncrypt.Decrypt(result.UserName, result.AuthToken)
            result.UserNamePassword = JxEncrypt.Decrypt(result.UserNamePassword, result.AuthToken)
        End If
        Return result
    End Function

    Private Function DeserializeObject(Of T)(ByVal rawXml As String) As T
        Dim objResponse As T
        Using xmlReader As Xml.XmlReader = Xml.XmlReader.Create(New System.IO.StringReader(rawXml))
            Dim dcs As New Runtime.Serialization.DataContractSerializer(GetType(T))
            objResponse = dcs.ReadObject(xmlReader)
        End Using
        Return objResponse
    End Function

    ''' <summary>
    ''' Signs in with entered credentials on a temporary factory aimed at the configured endpoint,
    ''' not the company endpoint. On success, the credentials are encrypted with the returned
    ''' AuthToken, the model is serialized and saved, sender objects are reloaded, routing rules may
    ''' be restored from the service, and the provider becomes Ready. It returns True only when the
    ''' reload yields credentials. A Nothing reply returns False with no message.
    ''' </summary>
    Public Function InitUser(ByVal username As String, ByVal password As String) As Boolean
        Dim result As Boolean = False
        Dim ChannF As ServiceModel.ChannelFactory(Of IOutlookAddinData) = Nothing
        Try
            'http://stackoverflow.com/questions/5868371/svcutil-generated-proxy-different-behavior
            ChannF = New ServiceModel.ChannelFactory(Of IOutlookAddinData)("BasicHttpBinding_IOutlookAddinData")
            ChannF.Credentials.UserName.UserName = username.ToString
            ChannF.Credentials.UserName.Password = password.ToString
            Dim client As IOutlookAddinData = Helpers.WithoutSyncContext(ChannF.CreateChannel)

            ' Cleared before the call, so a successful sign-in lifts the shared auth-error block
            ' that TestDBConnection checks.
            AddinModule.s_WCFAuthError = False
            Dim SenderCheck As SenderModel = client.InitUser
            If Not SenderCheck Is Nothing Then
                SenderCheck.UserName = JxEncrypt.Encrypt(username, SenderCheck.AuthToken)
                SenderCheck.UserNamePassword = JxEncrypt.Encrypt(password, SenderCheck.AuthToken)

                Dim senderCheckSerialize = Me.Serialize(Of SenderModel)(SenderCheck)
                Dim sql As New SQLCompact
                sql.SaveSender(PrivoRio.Helpers.GetBytes(senderCheckSerialize), SenderCheck)
                setSenderObjects()
                If Not _senderCreds Is Nothing Then
                    result = True
                End If
                ' Routing rules are restored from the service only on versions that use local
                ' routing, matching the IsMinVersion gate in Email_RoutingingRules.
                If AddinModule.IsMinimumVersion("4.0.66.0") Then
                    Dim sqlParamers = GetSqlParameterCollection
                    sqlParamers.AddWithValue("@EmpID", Sender.UIEmpID)
                    Dim resVersion As New DataSet
                    resVersion = client.Email_RoutingingRules(FillParameterModel(sqlParamers), Sender)
                    If resVersion.Tables.Count > 0 AndAlso resVersion.Tables(0).Rows.Count > 0 Then
                        sql.RestoreRoutesFromCloud(resVersion)
                    End If
                End If

                _status = DataProviderStatus.Ready
                AddinModule.s_AddinDataProviderStatus = DataProviderStatus.Ready
                AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES31, IntPtr.Zero, IntPtr.Zero)
            End If
            ChannF.Close()

        Catch ex As Exception
            If ChannF IsNot Nothing Then ChannF.Abort()
            ' Messages containing "security" or "secure" are reported as bad credentials.
            ' Otherwise the inner message is shown when present, else the outer one. Only
            ' _senderModel is cleared; _senderCreds keeps its value.
            If ex.Message.Contains("security") Or ex.Message.Contains("secure") Then
                MessageBox.Show("Invalid username or password.", "IxreniaCloud", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ElseIf ex.InnerException IsNot Nothing AndAlso ex.InnerException.Message IsNot Nothing Then
                MessageBox.Show("InitUser Error: " & ex.InnerException.Message, "IxreniaCloud", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show("InitUser Error: " & ex.Message, "IxreniaCloud", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            _senderModel = Nothing
        End Try
        Return result
    End Function

    Private _ShowWCFLastError As Boolean = False
    ''' <summary>
    ''' Returns True once per instance and False afterwards, so WCFEndpoint shows at most one error
    ''' box while later errors are only logged.
    ''' </summary>
    Private Function ShowError() As Boolean
        If Not _ShowWCFLastError Then
            _ShowWCFLastError = True
            Return True
        Else
            Return False
        End If
    End Function

    Private _mIsAuthorized As Boolean = False
    ''' <summary>
    ''' Returns the shared endpoint, asking the service only when that field is empty or "invalid
    ''' user". Without stored credentials it returns "" at once. A reply is expected as three
    ''' comma-separated values. For example, "base,svc,duplex" sets s_UrlBase = "base",
    ''' s_WCFEndpoint = "svc" and s_WCFDuplexEndpoint = "duplex". A reply with no comma is treated
    ''' as a credential failure. A reply with a comma but fewer than three parts throws outside the
    ''' Try.
    ''' </summary>
    Private ReadOnly Property WCFEndpoint As String
        Get
            _mIsAuthorized = False
            If SenderCreds Is Nothing Then Return ""
            Dim result As String = AddinModule.s_WCFEndpoint
            If String.IsNullOrEmpty(AddinModule.s_WCFEndpoint) Or AddinModule.s_WCFEndpoint = "invalid user" Then
                Dim ChannelFactory As New ServiceModel.ChannelFactory(Of IOutlookAddinData)("BasicHttpBinding_IOutlookAddinData")
                ChannelFactory.Credentials.UserName.UserName = SenderCreds.UserName
                ChannelFactory.Credentials.UserName.Password = SenderCreds.UserNamePassword
                Dim clientM As IOutlookAddinData = Helpers.WithoutSyncContext(ChannelFactory.CreateChannel)
                Try
                    result = clientM.GetCompanyEndpointUri
                Catch ex As Exception
                    HandleException("Error", "WCFEndpoint", ex)
                    ' Password or security wording in the inner message is treated as rejected
                    ' credentials. Other errors leave the shared endpoint unchanged and return "",
                    ' so the lookup is tried again on the next read.
                    If Not ex.InnerException Is Nothing AndAlso Not ex.InnerException.Message Is Nothing AndAlso (ex.InnerException.Message.ToLower.Contains("password") Or ex.InnerException.Message.ToLower.Contains("security")) Then
                        result = ""
                        HandleIncorrectUNP()
                    Else
                        If ShowError() Then
                            MessageBox.Show(ex.Message, "IxreniaCloud", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        AddinModule.MyDebug.HandleLogMsg("ERROR", "WCFEndpoint", ex.Message + vbCrLf + ex.ToString)
                    End If

                    ChannelFactory.Abort()
                    Return ""
                End Try
                If Not String.IsNullOrEmpty(result) Then
                    If (result.ToLower.Contains(",") = False) Then
                        result = ""
                        HandleIncorrectUNP()
                    Else
                        _mIsAuthorized = True
                        AddinModule.s_AddinDataProviderStatus = DataProviderStatus.Ready
                        _Status = DataProviderStatus.Ready
                        AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES31, IntPtr.Zero, IntPtr.Zero)
                        AddinModule.s_UrlBase = result.Split(",")(0)
                        AddinModule.s_WCFEndpoint = result.Split(",")(1)
                        AddinModule.s_WCFDuplexEndpoint = result.Split(",")(2)
                        ' The values finally stored are the split parts with one host name
                        ' replaced by another; these assignments override the three above.
                        AddinModule.s_UrlBase = result.Split(",")(0).Replace("dev.old-host.example", "dev.new-host.example")
                        AddinModule.s_WCFEndpoint = result.Split(",")(1).Replace("dev.old-host.example", "dev.new-host.example")
                        AddinModule.s_WCFDuplexEndpoint = result.Split(",")(2).Replace("dev.old-host.example", "dev.new-host.example")
                    End If
                Else
                    ' An empty reply is treated like rejected credentials: HandleIncorrectUNP runs
                    ' and the status becomes AuthError.
                    AddinModule.MyDebug.HandleLogMsg("Message", "WCFEndpoint", "No endpoint returned")
                    HandleIncorrectUNP()
                    AddinModule.s_WCFEndpoint = ""
                    _status = DataProviderStatus.AuthError
                End If
                ChannelFactory.Close()
            End If
            Return AddinModule.s_WCFEndpoint
        End Get
    End Property
    Private m_WCFSteamClient As IOutlookAddinService = Nothing
    ''' <summary>
    ''' Returns Nothing while the status is AuthError. Otherwise it builds the streaming channel
    ''' once, with the stored credentials, against "{endpoint}/uploadEmailMsg", and caches it.
    ''' SenderCreds must be available here because its user name is read without a check. When no
    ''' endpoint resolves, a channel to the configured default address is returned without caching,
    ''' so a new one is built on each read.
    ''' </summary>
    Private ReadOnly Property WCFSteamClient As IOutlookAddinService
        Get
            If _Status <> DataProviderStatus.AuthError Then
                If m_WCFSteamClient Is Nothing Then
                    Try
                        factoryStream.Close()
                    Catch ex As Exception
                        factoryStream.Abort()
                    End Try
                    factoryStream = New ChannelFactory(Of IOutlookAddinService)("BasicHttpBinding_IOutlookAddinService")
                    factoryStream.Credentials.UserName.UserName = SenderCreds.UserName
                    factoryStream.Credentials.UserName.Password = SenderCreds.UserNamePassword
                    If WCFEndpoint <> "" Then
                        Dim myEndpointAddress As New EndpointAddress(String.Format("{0}/uploadEmailMsg", WCFEndpoint))
                        m_WCFSteamClient = Helpers.WithoutSyncContext(factoryStream.CreateChannel(myEndpointAddress))
                        Return m_WCFSteamClient
                    Else
                        Return Helpers.WithoutSyncContext(factoryStream.CreateChannel)
                    End If
                Else
                    Return m_WCFSteamClient
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

    Private m_WCFClient As IOutlookAddinData = Nothing
    ''' <summary>
    ''' Builds the data channel only when none is cached, the status is not AuthError and
    ''' credentials exist; otherwise it returns the cached field, which may be Nothing. TLS 1.2 is
    ''' set on ServicePointManager, a process-wide setting, before the channel is created. As with
    ''' the stream client, an empty endpoint yields an uncached channel to the configured address.
    ''' </summary>
    Private ReadOnly Property WCFClient As IOutlookAddinData
        Get
            If m_WCFClient Is Nothing AndAlso _Status <> DataProviderStatus.AuthError AndAlso SenderCreds IsNot Nothing Then
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                Try
                    factory.Close()
                Catch ex As Exception
                    factory.Abort()
                End Try
                factory = New ChannelFactory(Of IOutlookAddinData)("BasicHttpBinding_IOutlookAddinData")
                factory.Credentials.UserName.UserName = SenderCreds.UserName
                factory.Credentials.UserName.Password = SenderCreds.UserNamePassword
                If WCFEndpoint <> "" Then
                    Dim myEndpointAddress As New EndpointAddress(String.Format("{0}", WCFEndpoint))
                    m_WCFClient = Helpers.WithoutSyncContext(factory.CreateChannel(myEndpointAddress))
                    Return m_WCFClient
                Else
                    Return Helpers.WithoutSyncContext(factory.CreateChannel)
                End If
            Else
                Return m_WCFClient
            End If
        End Get
    End Property

    ''' <summary>
    ''' Calendar_FillActionTemplates builds on this call; it returns an empty DataSet with no client
    ''' or on failure.
    ''' </summary>
    Public Function GetActionTemplates() As Data.DataSet
        Dim result As New DataSet
        Try
            If Not WCFClient Is Nothing Then
                result = WCFClient.GetActionTemplates(Sender)
            End If
        Catch ex As Exception
            HandleException("Error", "GetActionTemplates", ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Raises MaxItemsInObjectGraph to Integer.MaxValue on each operation of the endpoint's
    ''' contract. Find returns Nothing for an operation without a
    ''' DataContractSerializerOperationBehavior, and the late-bound assignment then throws.
    ''' </summary>
    Public Sub ModifyDataContractSerializerBehavior(ByVal endpoint As ServiceEndpoint)
        For Each operation As OperationDescription In endpoint.Contract.Operations
            Dim dataContractBehavior As Object =
                operation.Behaviors.Find(Of DataContractSerializerOperationBehavior)()

            dataContractBehavior.MaxItemsInObjectGraph = Integer.MaxValue ' or some appropriate value

            ' DataContractSerializerOperationBehavior class offers other capabilities as well 
        Next
    End Sub

#End Region

End Class
