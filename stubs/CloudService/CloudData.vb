' Stand-in for the cloud web service's data side: each operation the add-in calls, done over the
' CRM's own data through stubs/CrmDatabase (CrmStore: its SQLite file, tables and stored procedures).
' Where the CRM has a procedure for the job (the names the SQL Server provider calls) it is run;
' the rest is SQL over the same tables. The service keeps two tables of its own in that file:
' tblCloudOptions (the options a user saved) and tblCloudEmailAddresses (the clients' e-mail
' addresses with a change stamp, for the duplex push).
'
' The cloud's Guid IDs are the CRM's integer IDs in the Guid's first four bytes
' (employee 7 = 00000007-0000-0000-0000-000000000000), for users, the office (1), clients and
' action templates (tblQuickTypes.QuickTypeID; Guid.Empty = no template).
Imports CrmDatabase
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports PrivoRio.SRData
Imports PrivoRio.SRDuplex

Namespace Global.CloudService

    Public Class CloudData
        Private ReadOnly m_Settings As CloudSettings
        Private ReadOnly m_Lock As New Object
        Private m_Outlook As Outlook.Application
        Public ReadOnly Store As CrmStore

        Public Sub New(settings As CloudSettings)
            m_Settings = settings
            Store = New CrmStore(settings.CrmDatabase)
            Store.RunSql("CREATE TABLE IF NOT EXISTS tblCloudOptions (EmpID bigint, OptionName nvarchar(100), OptionValue nvarchar(255))", Nothing)
            Store.RunSql("CREATE TABLE IF NOT EXISTS tblCloudEmailAddresses (EmailAddressID integer PRIMARY KEY, ClientID bigint, EmailAddress nvarchar(100), IsDeleted bit DEFAULT 0, TableTS int)", Nothing)
        End Sub

#Region "Helpers"
        Public Shared Function IdGuid(id As Long) As Guid
            Return New Guid(CInt(id), 0, 0, New Byte(7) {})
        End Function

        Public Shared Function GuidId(g As Guid) As Integer
            Return BitConverter.ToInt32(g.ToByteArray(), 0)
        End Function

        Private Shared Function Args(ParamArray nameValues() As Object) As Dictionary(Of String, Object)
            Dim d As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For i As Integer = 0 To nameValues.Length - 2 Step 2
                d(CStr(nameValues(i))) = nameValues(i + 1)
            Next
            Return d
        End Function

        Private Function Proc(name As String, args As Dictionary(Of String, Object)) As DataSet
            Return Store.RunProcedure(name, args).DataSet
        End Function

        Private Function Sql(text As String, args As Dictionary(Of String, Object)) As DataTable
            Dim ds As DataSet = Store.RunSql(text, args).DataSet
            If ds.Tables.Count = 0 Then Return Nothing
            Return ds.Tables(0)
        End Function

        Private Shared Function Wrap(table As DataTable) As DataSet
            Dim ds As New DataSet("CloudResult")
            If table IsNot Nothing Then
                If table.DataSet IsNot Nothing Then table.DataSet.Tables.Remove(table)
                ds.Tables.Add(table)
            End If
            Return ds
        End Function

        Private Shared Function HasRows(ds As DataSet) As Boolean
            Return ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0
        End Function

        ''' <summary>The user the call is made for: the sender's UIEmpID, else the one user held.</summary>
        Private Function EmpOf(sender As SenderModel) As Integer
            If sender IsNot Nothing AndAlso sender.UIEmpID > 0 Then Return sender.UIEmpID
            Return m_Settings.UIEmpID
        End Function

        Private Function ClientName(row As DataRow) As String
            Dim name As String = Trim(row("FirstName").ToString & " " & row("LastName").ToString)
            If name = "" Then name = row("CompanyName").ToString
            Return name
        End Function
#End Region

#Region "Sign-in, options, version"
        ''' <summary>The one user held: the CRM employee UIEmpID, with the options it saved.</summary>
        Public Function InitUser() As SenderModel
            Dim emp As DataTable = Sql("Select EmpID From tblEmployees Where EmpID = @EmpID", Args("@EmpID", m_Settings.UIEmpID))
            If emp Is Nothing OrElse emp.Rows.Count = 0 Then Throw New ServiceModel.FaultException("Incorrect Username or Password")
            Return New SenderModel With {
                .AuthToken = Guid.NewGuid().ToString(),
                .EmpID = IdGuid(m_Settings.UIEmpID),
                .OfficeID = IdGuid(1),
                .SupportID = m_Settings.UIEmpID,
                .UIEmpID = m_Settings.UIEmpID,
                .UserName = m_Settings.UserName,
                .Options = GetOptions(m_Settings.UIEmpID)}
        End Function

        ''' <summary>Saved options, else the defaults: filing on, no action template.</summary>
        Private Function GetOptions(empID As Integer) As AddinOptionModel()
            Dim values As New Dictionary(Of String, String) From {
                {"EmailHandling", "ON"}, {"EmailHandlingInbox", Guid.Empty.ToString()}, {"EmailHandlingSent", Guid.Empty.ToString()}}
            Dim saved As DataTable = Sql("Select OptionName, OptionValue From tblCloudOptions Where EmpID = @EmpID", Args("@EmpID", empID))
            For Each row As DataRow In saved.Rows
                values(row("OptionName").ToString) = row("OptionValue").ToString
            Next
            Return values.Select(Function(kv) New AddinOptionModel With {.OptionName = kv.Key, .OptionValue = kv.Value}).ToArray()
        End Function

        Public Sub SaveOptions(sender As SenderModel)
            If sender.Options Is Nothing Then Return
            For Each o As AddinOptionModel In sender.Options
                Dim a = Args("@EmpID", EmpOf(sender), "@OptionName", o.OptionName, "@OptionValue", o.OptionValue)
                Store.RunSql("Delete From tblCloudOptions Where EmpID = @EmpID And OptionName = @OptionName;" &
                             "Insert Into tblCloudOptions (EmpID, OptionName, OptionValue) Values (@EmpID, @OptionName, @OptionValue)", a)
            Next
        End Sub

        ''' <summary>One row (MinVersion, VersionHelpURL) when a minimum version is set, else none.</summary>
        Public Function AddinVersionCheck(p As CloudParams) As DataSet
            Dim t As New DataTable("Version")
            t.Columns.Add("MinVersion", GetType(String))
            t.Columns.Add("VersionHelpURL", GetType(String))
            If m_Settings.MinVersion <> "" Then t.Rows.Add(m_Settings.MinVersion, m_Settings.VersionHelpURL)
            Return Wrap(t)
        End Function
#End Region

#Region "Clients, actions, templates, contacts"
        ''' <summary>The CRM's client search (ID, Last Name, First Name, Record Name).</summary>
        Public Function SeachForClient(p As CloudParams, sender As SenderModel) As DataSet
            Return Proc("proc_EmailSearchForClient", Args("@LastName", p.Text("LastName"), "@EmpID", EmpOf(sender)))
        End Function

        Public Function ActionExists(p As CloudParams) As Boolean
            Dim id As Object = If(p.Has("UIActionID"), p("UIActionID"), p("ActionID"))
            Return HasRows(Proc("proc_OLCalendarActionExists", Args("@ActionID", id)))
        End Function

        ''' <summary>The add-in has imported the contacts up to @LastSyncTS (TableTS): they leave the user's queue.</summary>
        Public Sub UpdateLastTS(p As CloudParams, sender As SenderModel)
            Dim emp As Integer = EmpOf(sender)
            If TypeOf p("EmpID") Is Guid Then emp = GuidId(CType(p("EmpID"), Guid))
            Store.RunSql("Delete From tblOutlookContactsSync Where EmpID = @EmpID And TableTS <= @TS", Args("@TS", p.Number("LastSyncTS"), "@EmpID", emp))
        End Sub

        Public Function GetActionTemplates() As DataSet
            Dim rows As DataTable = Sql("Select QuickTypeID, QuickTypeName From tblQuickTypes Order By QuickTypeName", Nothing)
            Dim t As New DataTable("Templates")
            t.Columns.Add("templateID", GetType(String))
            t.Columns.Add("templateName", GetType(String))
            For Each row As DataRow In rows.Rows
                t.Rows.Add(IdGuid(CLng(row("QuickTypeID"))).ToString(), row("QuickTypeName").ToString)
            Next
            Return Wrap(t)
        End Function

        ''' <summary>The CRM's appointment import; a new action gets the chosen template (the cloud's Guid text).</summary>
        Public Function Calendar_Import(p As CloudParams, sender As SenderModel) As DataSet
            Dim ds As DataSet = Proc("proc_OLCalendarImport", p.ToStore())
            Dim template As Guid
            If p.Number("ActionID") <= 0 AndAlso HasRows(ds) AndAlso Guid.TryParse(p.Text("TemplateID"), template) Then
                SetTemplate(ds.Tables(0).Rows(0)("ActionID"), template)
            End If
            Return ds
        End Function

        ''' <summary>The action's note becomes @Note, with the SQL the SQL Server provider runs.</summary>
        Public Sub Calendar_ImportUpdateNote(p As CloudParams)
            Store.RunSql("Update tblClientActions set Note = @Note Where ClientActionID = @ClientActionID", p.ToStore())
        End Sub
#End Region

#Region "Managing the mail of an action"
        ''' <summary>Tables(0) the action's mail; Tables(1) what is left of the action, client and mail.</summary>
        Public Function ManageEmail_Load(p As CloudParams) As DataSet
            Dim a = Args("@ActionID", p("ActionID"))
            Dim ds As DataSet = Proc("proc_EmailListByActionID", a)
            Dim rest As DataSet = Proc("proc_EmailListByActionIDNoLoad", a)
            If ds.Tables.Count > 0 AndAlso rest.Tables.Count > 0 Then
                Dim t As DataTable = rest.Tables(0)
                rest.Tables.Remove(t)
                t.TableName = "NoData"
                ds.Tables.Add(t)
            End If
            Return ds
        End Function

        Public Function ManageEmail_MoveToNewAction(p As CloudParams, sender As SenderModel, templateID As Guid) As DataSet
            Dim ds As DataSet = Proc("proc_EmailMoveToNewAction", p.ToStore())
            If HasRows(ds) Then SetTemplate(ds.Tables(0).Rows(0)("ActionID"), templateID)
            Return ds
        End Function

        ''' <summary>A mail filed again without its token: its old record is moved to the new one (@OrigEmailID, @NewEmailID).</summary>
        Public Sub Email_MoveToNewAction(p As CloudParams)
            Proc("proc_EmailHandleMoveToNewAction", p.ToStore())
        End Sub

        Public Sub ManageEmail_MoveToExistingAction(p As CloudParams)
            Proc("proc_EmailMoveToExistingAction", p.ToStore())
        End Sub

        ''' <summary>Takes the mail off its action and, when asked, deletes the action it leaves empty.</summary>
        Public Sub RemoveFromAction(p As CloudParams)
            Dim action As DataTable = Sql("Select ClientActionID From tblClientActionsEmails Where EmailID = @EmailID", Args("@EmailID", p.Number("EmailID")))
            Proc("proc_EmailRemoveFromAction", Args("@EmailID", p.Number("EmailID")))
            If action.Rows.Count > 0 AndAlso p("DeleteAction") IsNot Nothing AndAlso CBool(p("DeleteAction")) Then
                Dim a = Args("@ClientActionID", action.Rows(0)(0))
                If CanDelete(a).Rows(0)("ActionCount") = 0 Then
                    Store.RunSql("Delete From tblClientActionsOutlookCalendar Where ClientActionID = @ClientActionID;" &
                                 "Delete From tblClientActions Where ClientActionID = @ClientActionID", a)
                End If
            End If
        End Sub

        Public Sub ManageEmail_CleanUp(p As CloudParams)
            Proc("proc_EmailMoveCleanUp", Args("@ClientActionID", p("ClientActionID"), "@LastEmailID", p("LastEmailID")))
        End Sub

        ''' <summary>ActionCount: mail on the mail's action; LinkedCount: its documents and appointments.</summary>
        Public Function ManageEmail_CleanUpCanDelete(p As CloudParams) As DataSet
            Dim action As DataTable = Sql("Select ClientActionID From tblClientActionsEmails Where EmailID = @EmailID", Args("@EmailID", p.Number("EmailID")))
            Dim id As Long = If(action.Rows.Count > 0 AndAlso Not IsDBNull(action.Rows(0)(0)), CLng(action.Rows(0)(0)), 0)
            Return Wrap(CanDelete(Args("@ClientActionID", id)))
        End Function

        Private Function CanDelete(a As Dictionary(Of String, Object)) As DataTable
            Return Sql("Select (Select Count(*) From tblClientActionsEmails Where ClientActionID = @ClientActionID) AS [ActionCount::int]," &
                       " (Select Count(*) From tblClientActionsDocuments Where ClientActionID = @ClientActionID)" &
                       " + (Select Count(*) From tblClientActionsOutlookCalendar Where ClientActionID = @ClientActionID) AS [LinkedCount::int]", a)
        End Function

        Public Function ManageEmail_MoveConfirm(p As CloudParams) As Boolean
            Return HasRows(Proc("proc_EmailMoveConfirm", Args("@ClientActionID", p("ClientActionID"))))
        End Function
#End Region

#Region "Filing mail"
        ''' <summary>
        ''' Prep (a mail being sent): the CRM's proc_EmailPrepSent finds the recipient's client and
        ''' opens an action; row 0 column 0 is its ID. Save: the CRM's proc_Email files the mail for
        ''' the address, the action (ActionID) or the chosen client (@ClientID); the row gives the
        ''' folder path, attachment prefix, EmailID, ClientActionID (by position) and EmailID,
        ''' ClientActionID, ClientID, PrivateDeleteFromTracker, ActionDeleted (by name). The mail's
        ''' content comes later with UploadEmailMsg. TemplateID is the user's Sent or Inbox option.
        ''' </summary>
        Public Function HandelEmailAction(p As CloudParams, sender As SenderModel, isPrep As Boolean, actionID As Integer, entryID As String, templateID As Guid) As DataSet
            Dim emp As Integer = EmpOf(sender)
            Dim ds As DataSet
            If isPrep Then
                ds = Proc("proc_EmailPrepSent", Args("@Subject", "", "@EmpID", emp, "@PrivateEmailToMatch", p.Text("Email")))
                If HasRows(ds) Then SetTemplate(ds.Tables(0).Rows(0)(0), templateID)
                Return ds
            End If
            Dim sent As Boolean = IsSentTemplate(emp, templateID)
            ds = Proc("proc_Email", Args(
                "@ToAddress", If(sent, p.Text("Email"), ""), "@FromAddress", If(sent, "", p.Text("Email")),
                "@SenderName", "", "@CC", "", "@Bcc", "", "@Subject", "", "@BodyText", "", "@BodyHTML", "",
                "@InFolder", If(sent, "SentItems", "Inbox"), "@EntryID", entryID, "@ConversationIndex", "",
                "@ClientActionID", actionID, "@EmpID", emp, "@PrivateMailDate", Date.Now,
                "@SentOn", If(sent, CObj(Date.Now), DBNull.Value), "@ReceivedOn", If(sent, DBNull.Value, CObj(Date.Now)),
                "@PrivateEmailAddToMatch", p.Text("Email"), "@PrivateInOrOut", If(sent, "OUT", "IN"),
                "@PrivateUsersEmailHandling", "ON", "@PrivateDeleteFromTracker", -1, "@ClientIDManual", p.Number("ClientID")))
            If HasRows(ds) AndAlso CLng(ds.Tables(0).Rows(0)("ClientActionID")) <> actionID Then SetTemplate(ds.Tables(0).Rows(0)("ClientActionID"), templateID)
            Return ds
        End Function

        ''' <summary>An action the service has just made gets the user's action template.</summary>
        Private Sub SetTemplate(actionID As Object, templateID As Guid)
            If templateID = Guid.Empty OrElse IsDBNull(actionID) Then Return
            Store.RunSql("Update tblClientActions Set QuickTypeID = @QuickTypeID Where ClientActionID = @ClientActionID",
                         Args("@QuickTypeID", GuidId(templateID), "@ClientActionID", actionID))
        End Sub

        ''' <summary>The add-in sends the Sent option's template for sent mail; the same template for both means inbound.</summary>
        Private Function IsSentTemplate(emp As Integer, templateID As Guid) As Boolean
            Dim o = GetOptions(emp).ToDictionary(Function(x) x.OptionName, Function(x) x.OptionValue)
            Return String.Equals(o("EmailHandlingSent"), templateID.ToString(), StringComparison.OrdinalIgnoreCase) AndAlso
                Not String.Equals(o("EmailHandlingInbox"), templateID.ToString(), StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>The user's filed mail whose .msg never arrived.</summary>
        Public Function Email_FixNullEmails(p As CloudParams, sender As SenderModel) As DataSet
            Dim emp As Long = If(p.Has("EmpID"), p.Number("EmpID"), EmpOf(sender))
            Return Wrap(Sql("Select EntryID, EmailID AS UIEmailID, ClientActionID AS UIActionID, ClientID AS UIRecordID, EmpID AS UIEmpID" &
                            " From tblClientActionsEmails Where EmpID = @EmpID And EmailBlob Is Null And EntryID Is Not Null And EntryID <> ''", Args("@EmpID", emp)))
        End Function

        ''' <summary>Outlook no longer has the item: the mail is not asked for again.</summary>
        Public Sub Email_FixNullEmails_NotFound(p As CloudParams)
            Store.RunSql("Update tblClientActionsEmails Set EntryID = Null Where EntryID = @EntryID And EmailBlob Is Null", Args("@EntryID", p.Text("EntryID")))
        End Sub

        Public Function Email_RoutingingRules(p As CloudParams, sender As SenderModel) As DataSet
            Return Wrap(Sql("Select RouteType, RouteToClientID, EmailAddress, SearchWords, LastWordBeforePhone, EmpID From tblOutlookEmailRouter Where EmpID = @EmpID",
                            Args("@EmpID", If(p.Has("EmpID"), p.Number("EmpID"), EmpOf(sender)))))
        End Function

        ''' <summary>The clients the user's rules route to.</summary>
        Public Function Email_RoutingingRulesGetRouteToClient(p As CloudParams, sender As SenderModel) As DataSet
            Dim rows As DataTable = Sql("Select Distinct c.ClientID, c.FirstName, c.LastName, c.CompanyName From tblOutlookEmailRouter r" &
                                        " Join tblClients c On c.ClientID = r.RouteToClientID Where r.EmpID = @EmpID",
                                        Args("@EmpID", If(p.Has("EmpID"), p.Number("EmpID"), EmpOf(sender))))
            Dim t As New DataTable("RouteToClient")
            t.Columns.Add("UIRecordID", GetType(Long))
            t.Columns.Add("RecordName", GetType(String))
            For Each row As DataRow In rows.Rows
                t.Rows.Add(CLng(row("ClientID")), ClientName(row))
            Next
            Return Wrap(t)
        End Function

        ''' <summary>The user's rules become the ones the add-in sends.</summary>
        Public Sub Email_RoutingingRulesArchive(ds As DataSet, sender As SenderModel)
            Dim emp As Integer = EmpOf(sender)
            SyncLock m_Lock
                Store.RunSql("Delete From tblOutlookEmailRouter Where EmpID = @EmpID", Args("@EmpID", emp))
                If ds Is Nothing OrElse ds.Tables.Count = 0 Then Return
                For Each row As DataRow In ds.Tables(0).Rows
                    Dim a = Args("@EmpID", emp)
                    For Each col As String In {"RouteToClientID", "RouteType", "EmailAddress", "SearchWords", "LastWordBeforePhone"}
                        a("@" & col) = If(row.Table.Columns.Contains(col), row(col), DBNull.Value)
                    Next
                    Store.RunSql("Insert Into tblOutlookEmailRouter (EmpID, RouteToClientID, RouteType, EmailAddress, SearchWords, LastWordBeforePhone)" &
                                 " Values (@EmpID, @RouteToClientID, @RouteType, @EmailAddress, @SearchWords, @LastWordBeforePhone)", a)
                Next
            End SyncLock
        End Sub

        ''' <summary>
        ''' Stores the .msg as MsgFolder/&lt;EmailID&gt;.msg and in the filed mail's row, whose subject,
        ''' addresses, bodies and dates come from the message (read by the Outlook stand-in's own code).
        ''' </summary>
        Public Sub UploadEmailMsg(request As EmailMsgModel)
            Dim file As String = IO.Path.Combine(m_Settings.MsgFolder, request.EmailID & ".msg")
            Using f As IO.FileStream = IO.File.Create(file)
                request.FileByteStream.CopyTo(f)
            End Using
            Dim mail As Outlook.MailItem
            SyncLock m_Lock
                If m_Outlook Is Nothing Then m_Outlook = New Outlook.Application(IO.Path.Combine(m_Settings.MsgFolder, "Outlook"))
                mail = m_Outlook.CreateItemFromTemplate(file)
            End SyncLock
            Dim a = Args("@EmailID", request.EmailID, "@Blob", IO.File.ReadAllBytes(file), "@InFolder", request.InFolder,
                         "@SentOn", If(request.SentOn.HasValue, CObj(request.SentOn.Value.ToLocalTime()), DBNull.Value),
                         "@ReceivedOn", If(request.ReceivedOn.HasValue, CObj(request.ReceivedOn.Value.ToLocalTime()), DBNull.Value),
                         "@Subject", mail.Subject, "@FromAddress", mail.SenderEmailAddress, "@SenderName", mail.SenderName,
                         "@BodyText", mail.Body, "@BodyHTML", mail.HTMLBody)
            For Each kind In {New With {.Name = "@ToAddress", .Type = 1}, New With {.Name = "@CC", .Type = 2}, New With {.Name = "@BCC", .Type = 3}}
                a(kind.Name) = String.Join(";", From r As Outlook.Recipient In mail.Recipients Where r.Type = kind.Type Select If(r.Address <> "", r.Address, r.Name))
            Next
            Store.RunSql("Update tblClientActionsEmails Set EmailBlob = @Blob, InFolder = IFNULL(@InFolder, InFolder), SentOn = IFNULL(@SentOn, SentOn)," &
                         " ReceivedOn = IFNULL(@ReceivedOn, ReceivedOn), Subject = @Subject, FromAddress = IFNULL(@FromAddress, FromAddress)," &
                         " SenderName = @SenderName, ToAddress = @ToAddress, CC = @CC, BCC = @BCC, BodyText = @BodyText, BodyHTML = @BodyHTML Where EmailID = @EmailID", a)
        End Sub
#End Region

#Region "Duplex push"
        ''' <summary>
        ''' The e-mail addresses changed since lastEmailSyncTS (all clients) and up to 50 of the user's
        ''' queued contacts (tblOutlookContactsSync) since lastSyncTS, oldest first.
        ''' </summary>
        Public Function GetUpdates(userID As Guid, lastSyncTS As Integer, lastEmailSyncTS As Integer) As CallBackModels
            Dim emp As Integer = If(userID = Guid.Empty, m_Settings.UIEmpID, GuidId(userID))
            Dim result As New CallBackModels
            SyncLock m_Lock
                StampEmailAddresses()
                Dim addresses As DataTable = Sql("Select a.EmailAddressID, a.ClientID, a.EmailAddress, a.IsDeleted, a.TableTS, c.FirstName, c.LastName, c.CompanyName" &
                                                 " From tblCloudEmailAddresses a Left Join tblClients c On c.ClientID = a.ClientID" &
                                                 " Where a.TableTS > @TS Order By a.TableTS", Args("@TS", lastEmailSyncTS))
                result.EmailAddresses = addresses.Rows.Cast(Of DataRow).Select(Function(r) New OutlookDataNotificationModel With {
                    .EmailAddressID = CInt(r("EmailAddressID")), .ClientID = CInt(r("ClientID")), .ClientGuidID = IdGuid(CLng(r("ClientID"))),
                    .EmailAddress = r("EmailAddress").ToString, .ClientName = ClientName(r), .IsDeleted = CBool(r("IsDeleted")),
                    .TableTS = CInt(r("TableTS"))}).ToArray()
            End SyncLock
            Dim a = Args("@EmpID", emp, "@TS", lastSyncTS)
            Dim contacts As DataTable = Sql("Select * From tblOutlookContactsSync Where EmpID = @EmpID And TableTS > @TS Order By TableTS Limit 50", a)
            result.ContactSync = contacts.Rows.Cast(Of DataRow).Select(AddressOf ToSyncModel).ToArray()
            result.ContactSyncCount = CInt(Sql("Select Count(*) AS [N::int] From tblOutlookContactsSync Where EmpID = @EmpID And TableTS > @TS", a).Rows(0)(0))
            Return result
        End Function

        ''' <summary>A contact row as OutlookDataSyncModel: each column into the property of its name.</summary>
        Private Shared Function ToSyncModel(row As DataRow) As OutlookDataSyncModel
            Dim model As New OutlookDataSyncModel
            For Each col As DataColumn In row.Table.Columns
                Dim prop = GetType(OutlookDataSyncModel).GetProperty(col.ColumnName)
                Dim v As Object = row(col)
                If prop Is Nothing OrElse IsDBNull(v) Then Continue For
                If prop.PropertyType Is GetType(Guid) Then
                    v = IdGuid(CLng(v))
                ElseIf prop.PropertyType Is GetType(Integer) Then
                    v = If(IsNumeric(v), CInt(v), 0)
                ElseIf prop.PropertyType Is GetType(String) Then
                    v = v.ToString
                End If
                prop.SetValue(model, v)
            Next
            Return model
        End Function

        ''' <summary>
        ''' Brings tblCloudEmailAddresses in line with the clients' Email1-3Address: a new address gets
        ''' a new row, an address gone (or its client deleted) is marked IsDeleted; both get the next stamp.
        ''' </summary>
        Private Sub StampEmailAddresses()
            Dim current As New HashSet(Of String)
            Dim clients As DataTable = Sql("Select ClientID, Email1Address, Email2Address, Email3Address From tblClients Where IFNULL(Deleted, 0) = 0", Nothing)
            For Each row As DataRow In clients.Rows
                For Each col As String In {"Email1Address", "Email2Address", "Email3Address"}
                    If row(col).ToString.Trim <> "" Then current.Add(row("ClientID").ToString & "|" & row(col).ToString.Trim.ToLower)
                Next
            Next
            Dim known As New Dictionary(Of String, DataRow)
            For Each row As DataRow In Sql("Select EmailAddressID, ClientID, EmailAddress, IsDeleted From tblCloudEmailAddresses", Nothing).Rows
                known(row("ClientID").ToString & "|" & row("EmailAddress").ToString.ToLower) = row
            Next
            Dim stamp As Integer = CInt(Sql("Select IFNULL(Max(TableTS), 0) + 1 AS [TS::int] From tblCloudEmailAddresses", Nothing).Rows(0)(0))
            For Each key As String In current
                Dim parts = key.Split("|"c)
                Dim a = Args("@ClientID", CLng(parts(0)), "@EmailAddress", parts(1), "@TS", stamp)
                If Not known.ContainsKey(key) Then
                    Store.RunSql("Insert Into tblCloudEmailAddresses (ClientID, EmailAddress, IsDeleted, TableTS) Values (@ClientID, @EmailAddress, 0, @TS)", a)
                ElseIf CBool(known(key)("IsDeleted")) Then
                    Store.RunSql("Update tblCloudEmailAddresses Set IsDeleted = 0, TableTS = @TS Where ClientID = @ClientID And EmailAddress = @EmailAddress", a)
                End If
            Next
            For Each kv In known
                If Not current.Contains(kv.Key) AndAlso Not CBool(kv.Value("IsDeleted")) Then
                    Store.RunSql("Update tblCloudEmailAddresses Set IsDeleted = 1, TableTS = @TS Where EmailAddressID = @ID", Args("@ID", kv.Value("EmailAddressID"), "@TS", stamp))
                End If
            Next
        End Sub
#End Region
    End Class
End Namespace
