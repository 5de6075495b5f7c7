Imports System.Data.SqlClient
Imports PrivoRio

' The SQL Server provider (OutlookDataProvider = "ixrenia") against the CRM database stand-in, each
' call given its parameters the way the add-in's forms and handlers build them.
<Collection("CrmDatabase")>
Public Class IxreniaDataProviderTests
    Private ReadOnly Db As CrmDatabaseFixture
    ''' <summary>
    ''' The provider's calls connect with AddinModule.s_ConnectionString, which is shown by the
    ''' unreachable-database test that changes only that field.
    ''' </summary>
    Private ReadOnly Provider As New IxreniaDataProvider

    Public Sub New(db As CrmDatabaseFixture)
        Me.Db = db
        ' The connection string is a Shared field, so each test instance sets it again. This
        ' undoes the unreachable string one test writes.
        AddinModule.s_ConnectionString = db.ConnectionString
    End Sub

    <Fact>
    Public Sub ClientSearchFindsTheStoredClientsByLastName()
        ' The database is shared across the collection and keeps other tests' rows. Surnames used
        ' only here keep the match at two rows: "Quill%" matches Quillfeather and Quillon, but not
        ' Quist.
        Dim ann = Db.Insert("INSERT INTO tblClients (EmpID, FirstName, LastName) VALUES (1, 'Ann', 'Quillfeather')")
        Dim bob = Db.Insert("INSERT INTO tblClients (EmpID, FirstName, LastName) VALUES (1, 'Bob', 'Quillon')")
        Db.Insert("INSERT INTO tblClients (EmpID, FirstName, LastName) VALUES (1, 'Cy', 'Quist')")
        Dim p = Provider.GetSqlParameterCollection ' as frmClientSearch: typed text & "%", name without "@"
        p.AddWithValue("LastName", "Quill%")
        p.AddWithValue("@EmpID", 1L)
        Dim t = Provider.SeachForClient(p).Tables(0)
        Assert.Equal(2, t.Rows.Count)
        Assert.Equal(ann, CLng(t.Rows(0)("ID")))
        Assert.Equal("Quillfeather", t.Rows(0)("Last Name"))
        Assert.Equal("Ann", t.Rows(0)("First Name"))
        Assert.Equal(bob, CLng(t.Rows(1)("ID")))
    End Sub

    <Fact>
    Public Sub RoutingRuleSavedFromTheEditorRoutesTheSendersMail()
        Dim client = Db.Insert("INSERT INTO tblClients (EmpID, FirstName, LastName) VALUES (21, 'Dee', 'Router')")
        Dim p = Provider.GetSqlParameterCollection ' as frmJxRoutes.AddNewRoute
        p.AddWithValue("@EmpID", 21L)
        ' RouteID 0 with Command "insert" adds a new rule for employee 21.
        p.AddWithValue("@RouteID", 0)
        p.AddWithValue("@RouteToClientID", client)
        p.AddWithValue("@RouteType", "RouteByDomain")
        p.AddWithValue("@EmailAddress", "@router.example")
        p.AddWithValue("@SearchWords", "")
        p.AddWithValue("@LastWordBeforePhone", "")
        p.AddWithValue("@Command", "insert")
        Provider.Email_RoutingRulesIDU(p)

        p = Provider.GetSqlParameterCollection ' as frmJxRoutes.LoadGrid
        p.AddWithValue("EmpID", 21L)
        Dim grid = Provider.Email_RoutingRulesLoadGrid(p).Tables(0)
        Assert.Equal(1, grid.Rows.Count)
        ' The grid joins the client and shows the name as last name, comma, first name.
        Assert.Equal("Router, Dee", grid.Rows(0)("ClientName"))

        Dim rules = RulesFor(21, "ann@router.example", "")
        Assert.Equal("RouteByDomain", rules.Rows(0)("RouteType"))
        Assert.Equal(client, CLng(rules.Rows(0)("RouteToClientID")))
        Assert.Equal(0, RulesFor(22, "ann@router.example", "").Rows.Count) ' another employee's mail
    End Sub

    <Fact>
    Public Sub PhoneRuleFindsTheClientByTheNumberInTheSubject()
        ' The client's number is stored with punctuation, while the lookup below passes digits
        ' only.
        Dim client = Db.Insert("INSERT INTO tblClients (EmpID, LastName, MobileTelephoneNumber) VALUES (24, 'Caller', '(555) 201-3344')")
        Db.Sql("INSERT INTO tblOutlookEmailRouter (EmpID, RouteType, LastWordBeforePhone) VALUES (24, 'RoutePhone', 'from')")
        Dim p = RoutingParameters(24, "voicemail@pbx.example", "") ' EmailHandler.IxreniaRouting adds Phone to the same collection
        ' The rule has no EmailAddress, yet it is returned for this sender of employee 24.
        Assert.Equal("from", Provider.Email_RoutingingRules(p).Tables(0).Rows(0)("LastWordBeforePhone"))
        p.AddWithValue("Phone", "5552013344")
        Assert.Equal(client, CLng(Provider.Email_RoutingRulesLookPhone(p).Tables(0).Rows(0)("ClientID")))
    End Sub

    <Fact>
    Public Sub SavedAttachmentComesBackAsTheProceduresReturnValue()
        Dim mail = Db.Insert("INSERT INTO tblClientActionsEmails (ClientActionID, Subject) VALUES (0, 'with files')")
        Dim p = Provider.GetSqlParameterCollection ' as EmailHandler.SaveAttachments
        p.AddWithValue("@EmailID", mail)
        p.AddWithValue("@FileName", "/docs/Client/Attachments/7_plan.pdf")
        ' The procedure's return value is the new EmailAttachID, as text.
        Dim attachID As String = Provider.Email_SaveAttachments(p)

        Dim row = Db.Sql("SELECT EmailAttachID, EmailID FROM tblClientActionsEmailAttachments WHERE FileName = '/docs/Client/Attachments/7_plan.pdf'").Rows(0)
        Assert.Equal(CLng(row("EmailAttachID")).ToString, attachID)
        Assert.Equal(mail, CLng(row("EmailID")))
        ' Looking up that attachment ID returns the stored file name.
        Assert.Equal("/docs/Client/Attachments/7_plan.pdf", Provider.Email_MoveAttachments(New SqlParameter("@EmailAttachID", CInt(attachID))))
    End Sub

    <Fact>
    Public Sub CalendarFolderIsTheOneOfTheNamedOutlookConfiguration()
        ' The two rows share EmpID, StoreID and FolderID and differ only in OLConfigName, so the
        ' name alone picks the path.
        Db.Sql("INSERT INTO tblOutookConfigOptions (EmpID, Category, StoreID, FolderID, Folderpath, OLConfigName) VALUES (31, 'Calendar', 'S1', 'F1', '\\Mailbox\Calendar', 'Office')")
        Db.Sql("INSERT INTO tblOutookConfigOptions (EmpID, Category, StoreID, FolderID, Folderpath, OLConfigName) VALUES (31, 'Calendar', 'S1', 'F1', '\\Laptop\Calendar', 'Laptop')")
        Dim p = Provider.GetSqlParameterCollection ' as AddinModule.GetCalendarFolderPath
        p.AddWithValue("EmpID", 31L)
        p.AddWithValue("StoreID", "S1")
        p.AddWithValue("FolderID", "F1")
        p.AddWithValue("OLConfigName", "Laptop")
        Assert.Equal("\\Laptop\Calendar", Provider.GetCalendarFolderPath(p))
    End Sub

    <Fact>
    Public Sub ActionLookUpTakesTheGridsTextUnderTheCallersName()
        Dim action = Db.Insert("INSERT INTO tblClientActions (ClientID, EmpID, Subject) VALUES (1, 1, 'Review')")
        ' The ID goes as text in @UIActionID. An ID 1000 higher is assumed not to exist.
        Assert.True(Provider.ActionExists(New SqlParameter("@UIActionID", action.ToString)))
        Assert.False(Provider.ActionExists(New SqlParameter("@UIActionID", (action + 1000).ToString)))
    End Sub

    <Fact>
    Public Sub UnreachableDatabaseGivesAnEmptyResultNotAnException()
        ' Nothing is expected to listen on port 1 of the loopback address, and Connect Timeout 3
        ' keeps the failure short.
        AddinModule.s_ConnectionString = "Data Source=127.0.0.1,1;Initial Catalog=CRM;User ID=crm;Password=crm;Encrypt=False;Connect Timeout=3"
        ' A failed connection yields a DataSet with no tables.
        Assert.Equal(0, Provider.ManageEmail_Load(New SqlParameter("@ActionID", 1L)).Tables.Count)
        ' Passes only by not throwing.
        Provider.Calendar_ResetAppointment(Provider.GetSqlParameterCollection)
    End Sub

    Private Function RoutingParameters(empID As Long, fromAddress As String, cc As String) As SqlParameterCollection
        Dim p = Provider.GetSqlParameterCollection ' as EmailHandler.IxreniaRouting
        p.AddWithValue("EmpID", empID)
        p.AddWithValue("EmailAddress", fromAddress & ";" & fromAddress.Substring(fromAddress.IndexOf("@")))
        p.AddWithValue("CC", cc)
        Return p
    End Function

    Private Function RulesFor(empID As Long, fromAddress As String, cc As String) As DataTable
        Return Provider.Email_RoutingingRules(RoutingParameters(empID, fromAddress, cc)).Tables(0)
    End Function
End Class
