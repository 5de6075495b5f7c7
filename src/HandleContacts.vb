' Moves contact data between Outlook and a SQL Server database for the employee in s_EmpID, and
' records the Outlook folder tree for that employee. BuildFolderTable walks every store's folders,
' with RecursiveFolders appending rows to the shared m_DT, optionally adds rows for other users'
' calendars, then hands each row to DataProvider. UpdateOutlookContacts pulls pending rows from
' the database and writes them into Outlook through HandleContactOutlook. HandleContactJX goes the
' other way: it inserts an Outlook contact and tags it with the returned ID as a user property.
' WriteContactLMT and ReadContactFromQue share a one-line CSV under s_FolderWatcherName, and
' ReadingFromQ stops writes while that file is being replayed.
Imports Microsoft.Office
Imports Microsoft.Office.Interop
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data
Imports System.Security.Cryptography
Imports ErikEJ.SqlCe40
Imports System.Web
Imports AddinExpress.OL
Imports AddinExpress.MSO
Imports PrivoRio.AddinModule
''' <summary>
''' m_DT, m_Path and the folder fields below are instance state shared across calls. Two scans
''' running at once on one instance would overwrite each other's rows and paths.
''' </summary>
Public Class HandleContacts
    ''' <summary>
    ''' BuildFolderTable rebuilds this as a five-column folder table, and BuildDataTable replaces it
    ''' with contact columns. RecursiveFolders writes the folder column names into whatever table is
    ''' current, so it must only run while the folder table is in place.
    ''' </summary>
    Private m_DT As DataTable = Nothing
    ''' <summary>
    ''' Parent path that RecursiveFolders reads on entry and overwrites for each child it visits.
    ''' BuildFolderTable seeds it with "Store\Subfolder" before each top-level recursion.
    ''' </summary>
    Private m_Path As String
    ''' <summary>
    ''' Path of the current top-level subfolder.
    ''' </summary>
    Private m_hPath As String
    ''' <summary>
    ''' Set by ReadContactFromQue for the whole replay and cleared in its Finally. While it is True,
    ''' WriteContactLMT returns without touching the queue file that is being read.
    ''' </summary>
    Public ReadingFromQ As Boolean = False
    ''' <summary>
    ''' When True, WriteContactLMT writes nothing. It is public and only read in this class, so
    ''' callers decide when an import suppresses queue writes.
    ''' </summary>
    Public RunningFromImport As Boolean = False
    ''' <summary>
    ''' Holds the folder most recently passed to a nested RecursiveFolders call. BuildFolderTable
    ''' releases the wrapper it holds at the end of the scan.
    ''' </summary>
    Private m_RecurseFolder As Outlook.MAPIFolder = Nothing
    ''' <summary>
    ''' Set to True before each top-level RecursiveFolders call. Every level's Finally sets it to
    ''' False, so it is already False when the outermost call returns to BuildFolderTable.
    ''' </summary>
    Private m_RunningFolders As Boolean = False
    Private m_SubFolder As Outlook.MAPIFolder = Nothing

    ''' <summary>
    ''' Concatenates the decimal character code of each character with no separator, so "AB" gives
    ''' "6566". BuildFolderTable uses the result as both StoreID and FolderID for calendar rows that
    ''' have no real folder behind them. A Nothing input throws on Length, and the error is logged
    ''' with "" returned.
    ''' </summary>
    Public Function CharToInt(ByVal strInput As String) As String
        CharToInt = ""
        Try
            For i = 0 To strInput.Length - 1
                CharToInt = CharToInt & Asc(strInput.Substring(i, 1)).ToString
            Next
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "CharToInt", ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' Scans every top-level folder in every store into m_DT and reports progress through
    ''' Contacts_BuildFoldersProgress as it goes. It then sends each row through
    ''' Contacts_BuildfoldersComplete, one call per row. A failure inside one store or one row is
    ''' logged and the scan moves on. Only a failure outside those loops reaches the outer handler
    ''' that shows an error.
    ''' </summary>
    Public Sub BuildFolderTable(ByRef olApp As Outlook._Application)
        ' This first progress call carries only @EmpID. Every later call reuses sp, whose @Path
        ' value is rewritten before each send.
        Dim sqlParams As SqlParameterCollection = DataProvider.GetSqlParameterCollection()
        sqlParams.AddWithValue("@EmpID", s_EmpID)
        DataProvider.Contacts_BuildFoldersProgress(sqlParams)
        Dim myFolders As Outlook.Folders = Nothing
        Dim subFolders As Outlook.Folders = Nothing
        Dim myFolder As Outlook.MAPIFolder = Nothing
        Dim thisFolder As Outlook.MAPIFolder = Nothing
        Dim aNameSpace As Outlook._NameSpace = Nothing
        Dim fld As Outlook.MAPIFolder = Nothing
        Dim items As Outlook.Items = Nothing
        Dim itemsItem As Outlook._Items = Nothing
        Dim AL As Outlook.AddressList = Nothing
        Dim ALs As Outlook.AddressLists = Nothing
        Dim Ae As Outlook.AddressEntry = Nothing
        Dim AEs As Outlook.AddressEntries = Nothing
        Dim OLUser As Outlook.Recipient = Nothing
        ' DisableOOMWarnings is switched on before any Outlook property is read, so reading
        ' StoreID, EntryID and address entries does not prompt the user. The Finally switches it
        ' back off.
        Dim secure As New AddinExpress.Outlook.SecurityManager
        Dim fldrPath As String = ""
        Try
            secure.DisableOOMWarnings = True
            Dim i As Integer = 0
            aNameSpace = olApp.GetNamespace("MAPI")
            myFolders = aNameSpace.Folders
            ' These column names must match the DR.Item keys used here and in RecursiveFolders. A
            ' mismatch throws on assignment, and the row-level catch in RecursiveFolders only logs
            ' it.
            m_DT = New DataTable()
            m_DT.Columns.Add("EmpID", GetType(Integer))
            m_DT.Columns.Add("Path", GetType(String))
            m_DT.Columns.Add("StoreID", GetType(String))
            m_DT.Columns.Add("FolderID", GetType(String))
            m_DT.Columns.Add("DefaultItemType", GetType(String))

            Dim sp As SqlParameterCollection = DataProvider.GetSqlParameterCollection()
            sp.AddWithValue("@EmpID", s_EmpID)
            sp.AddWithValue("@DefaultItemType", "Message")
            sp.AddWithValue("@Path", "Scanning your Outlook Folders...Please Wait")
            DataProvider.Contacts_BuildFoldersProgress(sp)
            ' @DefaultItemType goes with the first progress call only. Exit For is required
            ' because removing an item from the collection while For Each is enumerating it would
            ' break the enumeration on the next step.
            For Each p As SqlParameter In sp
                If p.ParameterName = "@DefaultItemType" Then
                    sp.Remove(p)
                    Exit For
                End If
            Next
            ' The current user's display name is kept so the address-list pass below can skip the
            ' user's own entry by name.
            OLUser = aNameSpace.CurrentUser
            Dim OLUserName As String = OLUser.Name
            ' Outlook COM collections are indexed from 1, so the loops run from 1 to Count.
            For i = 1 To myFolders.Count
                Try
                    myFolder = myFolders.Item(i)
                    fldrPath = myFolder.Name
                    sp("@Path").Value = "Scanning " & fldrPath & "...Please Wait"
                    DataProvider.Contacts_BuildFoldersProgress(sp)
                    MyDebug.HandleLogMsg("Message", "BuildFolderTable Folder ", fldrPath)
                    subFolders = myFolder.Folders
                    ' For each first-level subfolder, m_Path is seeded with the store and
                    ' subfolder names before recursion. With store "Mailbox" and subfolder
                    ' "Inbox", the row path and the parent path handed to RecursiveFolders are
                    ' both "Mailbox\Inbox".
                    For ii = 1 To subFolders.Count
                        thisFolder = subFolders.Item(ii)
                        m_hPath = fldrPath & "\" & thisFolder.Name
                        m_Path = m_hPath
                        ' Rows.Add() with no arguments adds the row to the table at once, and
                        ' BeginEdit/EndEdit group the field writes. DefaultItemType is an Outlook
                        ' enum stored in a String column, so it is kept by its name, such as
                        ' "olContactItem". The comparison further down relies on that.
                        Dim DR As DataRow = m_DT.Rows.Add()
                        DR.BeginEdit()
                        DR.Item("EmpID") = s_EmpID
                        DR.Item("Path") = m_hPath
                        DR.Item("StoreID") = thisFolder.StoreID
                        DR.Item("FolderID") = thisFolder.EntryID
                        DR.Item("DefaultItemType") = thisFolder.DefaultItemType
                        DR.EndEdit()
                        ' RecursiveFolders runs synchronously and clears m_RunningFolders in its
                        ' Finally before returning. The flag is therefore already False when the
                        ' Do loop is reached.
                        m_RunningFolders = True
                        RecursiveFolders(thisFolder)
                        Do
                        Loop While m_RunningFolders = True
                    Next
                Catch ex As Exception
                    MyDebug.HandleLogMsg("ERROR", "BuildFolderTable", "Folder Name: " & fldrPath & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
                End Try
            Next

            ' Only this provider name gets the shared-calendar rows and real item counts. Every
            ' other provider goes to the Else branch, which sends the folder rows with both counts
            ' at zero.
            If DataProvider.GetProviderName = "Ixrenia" Then
                Try
                    sp("@Path").Value = "Looking For Shared Calendars...Please Wait"
                    DataProvider.Contacts_BuildFoldersProgress(sp)
                    ' Address lists are matched by display name. The search stops at the first one
                    ' named exactly "Global Address List", and Exit For skips any later lists.
                    ALs = aNameSpace.AddressLists
                    For ii = 1 To ALs.Count
                        AL = ALs.Item(ii)
                        If AL.Name = "Global Address List" Then
                            MyDebug.HandleLogMsg("Message", "BuildFolderTable - Checking Shared Calendars ", "got Global Address List")
                            AEs = AL.AddressEntries
                            For i = 1 To AEs.Count
                                Ae = AEs.Item(i)
                                Dim SName As String = Ae.Name
                                ' Entries whose name equals the current user's display name are
                                ' skipped, so the user's own mailbox is not listed as a shared
                                ' calendar.
                                If Not SName = OLUserName Then
                                    Try
                                        ' Doubling single quotes affects only the progress text,
                                        ' so "O'Neil" becomes "O''Neil". The row's Path below uses
                                        ' the unchanged name.
                                        sp("@Path").Value = "Checking Mailbox " & SName.Replace("'", "''") & " for shared calendar...Please Wait"
                                        DataProvider.Contacts_BuildFoldersProgress(sp)
                                    Catch ex As Exception

                                    End Try

                                    Dim CalName As String = ""
                                    ' In the Outlook library, display type 0 is a single user, so
                                    ' distribution lists and other entry kinds get no calendar
                                    ' row.
                                    If Ae.DisplayType() = 0 Then
                                        Try
                                            ' No folder is resolved for these rows. StoreID and
                                            ' FolderID both hold CharToInt of the name, so "Ann"
                                            ' yields "65110110" in both columns. Path becomes
                                            ' "Mailbox - Ann\Calendar", and the item type is the
                                            ' literal "olAppointmentItem", which never matches the
                                            ' contact test below.
                                            CalName = CharToInt(SName)
                                            Dim drr As DataRow = m_DT.Rows.Add()
                                            drr.BeginEdit()
                                            drr.Item("EmpID") = s_EmpID
                                            drr.Item("Path") = "Mailbox - " & SName & "\Calendar"
                                            drr.Item("StoreID") = CalName
                                            drr.Item("FolderID") = CalName
                                            drr.Item("DefaultItemType") = "olAppointmentItem"
                                            drr.EndEdit()
                                        Catch ex As Exception
                                            MyDebug.HandleLogMsg("ERROR", "BuildFolderTable - Shared Calendar Resolve", ex.Message & vbCrLf & ex.StackTrace)
                                        End Try
                                    End If
                                End If
                            Next
                            Exit For
                        End If
                    Next
                Catch ex As Exception
                    MyDebug.HandleLogMsg("ERROR", "BuildFolderTable - Shared Calendar", ex.Message & vbCrLf & ex.StackTrace)
                End Try

                sp("@Path").Value = "Updating Ixrenia...Please Wait"
                DataProvider.Contacts_BuildFoldersProgress(sp)

                ' A DASL filter on a named MAPI property that keeps items whose value is at least
                ' 1. When olApp.Version starts with "12", it is swapped for the Jet-style filter
                ' "[ID] > '0'" on the ID user property.
                Dim cntRestrict As String = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/ID/0000001f"" >= 1 "
                If DataProvider.GetProviderName = "Ixrenia" Then
                    If olApp.Version.StartsWith("12") Then
                        cntRestrict = "[ID] > '0'"
                    End If
                End If
                'Loop the data that was retrieved from the folders and write them to the database
                For Each dr As DataRow In m_DT.Rows
                    Try
                        Dim JXClientsCount As Integer = 0
                        Dim NonJXClientsCount As Integer = 0
                        ' Only contact folders are opened. NonJXClientsCount is the folder's total
                        ' item count and JXClientsCount is the number matching cntRestrict, so a
                        ' folder with 120 contacts, 45 of them matching, sends 120 and 45. If
                        ' Restrict throws, the count stays 0 while the total is still sent.
                        If dr("DefaultItemType") = "olContactItem" Then
                            ' The folder is found by EntryID alone, with Type.Missing in place of
                            ' the store ID.
                            fld = aNameSpace.GetFolderFromID(dr("FolderID"), Type.Missing)
                            itemsItem = fld.Items
                            NonJXClientsCount = itemsItem.Count
                            Try
                                items = itemsItem.Restrict(cntRestrict)
                                JXClientsCount = items.Count
                            Catch ex As Exception

                            End Try
                        End If
                        ' VB names are case-insensitive, so SqlParams is the sqlParams local
                        ' declared at the top of the method. A fresh collection is assigned for
                        ' each row.
                        SqlParams = DataProvider.GetSqlParameterCollection()
                        SqlParams.AddWithValue("@EmpID", dr("EmpID"))
                        SqlParams.AddWithValue("@Path", dr("Path"))
                        SqlParams.AddWithValue("@StoreID", dr("StoreID"))
                        SqlParams.AddWithValue("@FolderID", dr("FolderID"))
                        SqlParams.AddWithValue("@DefaultItemType", dr("DefaultItemType"))
                        SqlParams.AddWithValue("@NonJXClientsCount", NonJXClientsCount)
                        SqlParams.AddWithValue("@JXClientsCount", JXClientsCount)
                        DataProvider.Contacts_BuildfoldersComplete(SqlParams)
                    Catch ex As Exception
                        MyDebug.HandleLogMsg("ERROR", "BuildFolderTable - proc_OutlookBuildFolders", "Folder Name: " & fldrPath & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
                    End Try
                Next
            Else
                ' For other providers, no folder is opened. Every row is sent with both counts at
                ' zero.
                For Each dr As DataRow In m_DT.Rows
                    Try
                        Dim JXClientsCount As Integer = 0
                        Dim NonJXClientsCount As Integer = 0
                        SqlParams = DataProvider.GetSqlParameterCollection()
                        SqlParams.AddWithValue("@EmpID", dr("EmpID"))
                        SqlParams.AddWithValue("@Path", dr("Path"))
                        SqlParams.AddWithValue("@StoreID", dr("StoreID"))
                        SqlParams.AddWithValue("@FolderID", dr("FolderID"))
                        SqlParams.AddWithValue("@DefaultItemType", dr("DefaultItemType"))
                        SqlParams.AddWithValue("@NonJXClientsCount", NonJXClientsCount)
                        SqlParams.AddWithValue("@JXClientsCount", JXClientsCount)
                        DataProvider.Contacts_BuildfoldersComplete(SqlParams)
                    Catch ex As Exception
                        MyDebug.HandleLogMsg("ERROR", "BuildFolderTable - proc_OutlookBuildFolders", "Folder Name: " & fldrPath & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
                    End Try
                Next

            End If
        Catch ex As Exception
            ' Only errors outside the per-store, address-list and per-row handlers reach here, for
            ' example failing to get the MAPI namespace. These are both logged and shown through
            ' HandleError.
            MyDebug.HandleLogMsg("ERROR", "BuildFolderTable", ex.Message & vbCrLf & ex.StackTrace)
            MyDebug.HandleError(ex, "An Error occurred while building folders for " & fldrPath)
        Finally
            ' All rows have been sent by this point, and the table is disposed together with the
            ' scan's other resources.
            m_DT.Dispose()
            secure.DisableOOMWarnings = False
            ' ReleaseComObject is called until it returns 0, which drops the wrapper completely.
            ' Any other managed variable holding the same wrapper can no longer be used
            ' afterwards.
            If Not myFolders Is Nothing Then
                Do While Marshal.ReleaseComObject _
                    (myFolders) > 0
                Loop
            End If

            If Not subFolders Is Nothing Then
                Do While Marshal.ReleaseComObject _
                    (subFolders) > 0
                Loop
            End If

            If Not fld Is Nothing Then
                Do While Marshal.ReleaseComObject _
                    (fld) > 0
                Loop
            End If

            If Not items Is Nothing Then
                Do While Marshal.ReleaseComObject _
                    (items) > 0
                Loop
            End If

            If Not itemsItem Is Nothing Then
                Do While Marshal.ReleaseComObject _
                    (itemsItem) > 0
                Loop
            End If

            If Not aNameSpace Is Nothing Then
                Do While Marshal.ReleaseComObject _
                    (aNameSpace) > 0
                Loop
            End If

            If Not m_RecurseFolder Is Nothing Then
                Do While Marshal.ReleaseComObject _
                    (m_RecurseFolder) > 0
                Loop
            End If
            ' myFolder, thisFolder, AL and Ae hold only the object last assigned in their loops,
            ' so these releases act on those last objects.
            If Not myFolder Is Nothing Then
                Do While Marshal.ReleaseComObject _
                    (myFolder) > 0
                Loop
            End If

            If Not thisFolder Is Nothing Then
                Do While Marshal.ReleaseComObject _
                    (thisFolder) > 0
                Loop
            End If
            If Not AL Is Nothing Then
                Do While Marshal.ReleaseComObject _
                    (AL) > 0
                Loop
            End If
            If Not Ae Is Nothing Then
                Do While Marshal.ReleaseComObject _
                    (Ae) > 0
                Loop
            End If
            If Not OLUser Is Nothing Then
                Do While Marshal.ReleaseComObject _
                    (OLUser) > 0
                Loop
            End If
            If Not ALs Is Nothing Then
                Do While Marshal.ReleaseComObject _
                    (ALs) > 0
                Loop
            End If
            If Not AEs Is Nothing Then
                Do While Marshal.ReleaseComObject _
                    (AEs) > 0
                Loop
            End If
            If Not m_SubFolder Is Nothing Then
                Do While Marshal.ReleaseComObject _
                    (m_SubFolder) > 0
                Loop
            End If

        End Try
    End Sub
    ''' <summary>
    ''' Adds a row to m_DT for every folder below fld, depth first. m_Path holds fld's path on entry;
    ''' each subfolder's path is fld's path plus its name. With Inbox &gt; A (leaf) and
    ''' Inbox &gt; C &gt; B, the rows are "Mailbox\Inbox\A", "Mailbox\Inbox\C" and "Mailbox\Inbox\C\B".
    ''' </summary>
    Private Sub RecursiveFolders(ByVal fld As Outlook.MAPIFolder)
        Dim subFolders As Outlook.Folders = Nothing
        ' The parent path is copied on entry because each nested call overwrites m_Path. Every
        ' sibling's path must be built from this saved value, not from whatever a deeper call left
        ' behind.
        Dim fldPath As String = m_Path

        Dim fldCount As Integer = 0
        Try
            subFolders = fld.Folders
            If IsNumeric(subFolders.Count) Then
                fldCount = subFolders.Count
            End If

            ' The child count is read once before the loop, so the loop bound does not change
            ' while children are being visited.
            For ii = 1 To fldCount
                Try
                    ' m_SubFolder and m_RecurseFolder are class fields shared by every recursion level. Only
                    ' the last folder they hold is released, in BuildFolderTable's Finally.
                    m_SubFolder = subFolders.Item(ii)
                    m_Path = fldPath & "\" & m_SubFolder.Name
                    MyDebug.HandleLogMsg("Message", "RecursiveFolders Folder ", m_Path)
                    ' The row is added before its fields are read. If StoreID, EntryID or
                    ' DefaultItemType throws, a row with only some fields set stays in m_DT and is
                    ' still sent later.
                    Dim DR As DataRow = m_DT.Rows.Add()

                    DR.BeginEdit()
                    DR.Item("EmpID") = s_EmpID
                    DR.Item("Path") = m_Path
                    DR.Item("StoreID") = m_SubFolder.StoreID
                    DR.Item("FolderID") = m_SubFolder.EntryID
                    DR.Item("DefaultItemType") = m_SubFolder.DefaultItemType
                    DR.EndEdit()
                    m_RecurseFolder = m_SubFolder
                    RecursiveFolders(m_RecurseFolder)


                Catch ex As Exception
                    MyDebug.HandleLogMsg("ERROR", "RecursiveFolders", ex.Message & vbCrLf & ex.StackTrace)
                End Try

            Next

        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "RecursiveFolders", ex.Message & vbCrLf & ex.StackTrace)
        Finally
            ' Every level clears m_RunningFolders as it exits, whether it ends normally or through
            ' the outer catch.
            m_RunningFolders = False
            ' Each level owns its own subFolders local, so one release per level matches the
            ' single Folders wrapper that level obtained.
            If Not subFolders Is Nothing Then
                Marshal.ReleaseComObject _
                    (subFolders)
            End If

        End Try
    End Sub
    ''' <summary>
    ''' Applies pending database changes to MyFolder. Rows come from proc_OutlookContactsSyncUID for
    ''' s_EmpID. A row with Mode "D" deletes the matching contact, and any other row updates the
    ''' matching contact or creates one tagged with an ID user property holding ClientID. Matching
    ''' is by that ID property. Afterwards, proc_OutlookContactsSyncDelete receives the highest
    ''' applied TS.
    ''' </summary>
    Public Sub UpdateOutlookContacts(ByRef MyFolder As Outlook.MAPIFolder)
        Dim DS As New DataSet
        Dim DA As New SqlDataAdapter
        Dim SQLCmd As SqlCommand = Nothing
        Dim SQLConn As New SqlConnection(s_ConnectionString)
        True_Add_In = True 'We are Iterating our Deletions only in the Add_In_Contacts  This allows us to delete the current Deleted date also in the Event - if we do then all
        Dim Items As Outlook._Items = Nothing
        Dim secure As New AddinExpress.Outlook.SecurityManager
        'Open the connection to the database
        Dim UP_Contacts As Outlook.UserProperty = Nothing
        Dim UPs_Contacts As Outlook.UserProperties = Nothing
        ' If the connection cannot be opened, the ADO.NET objects are disposed and the method
        ' returns before Outlook is touched or the security setting is changed.
        Try
            SQLConn.Open()
        Catch EX As Exception
            SQLConn.Dispose()
            DA.Dispose()
            DS.Dispose()
            MyDebug.HandleLogMsg("ERROR", "UpdateOutlookContacts", "Failed DB Connection " & EX.Message)
            Exit Sub
        End Try

        Try
            SQLCmd = New SqlCommand("proc_OutlookContactsSyncUID", SQLConn)
            SQLCmd.CommandType = CommandType.StoredProcedure
            SQLCmd.Parameters.AddWithValue("@EmpID", s_EmpID)
            Dim HighestTaskTime As Long = 0
            DA.SelectCommand = SQLCmd

            ' Fill leaves an already-open connection open, so the same connection is reused for
            ' the delete procedure after the loop.
            DA.Fill(DS)
            'If we got back some records then loop through all the records and write them to the contact if it exists or create a contact if it doesn't exist
            If DS.Tables.Count > 0 Then
                If DS.Tables(0).Rows.Count > 0 Then
                    MyDebug.HandleLogMsg("Message", "UpdateOutlookContacts", "Getting Contacts " & DS.Tables(0).Rows.Count)
                    secure.DisableOOMWarnings = True
                    Dim RowFailed As Boolean = False
                    For Each DR As DataRow In DS.Tables(0).Rows
                        Dim Item As Outlook._ContactItem = Nothing
                        Try
                            ' Items is fetched again for every row because the Finally below
                            ' releases it at the end of each row. Find looks for the contact whose
                            ' ID user property equals the row's ClientID.
                            Items = MyFolder.Items
                            Item = Items.Find("[ID] = '" & DR("ClientID") & "'")
                        Catch ex As Exception

                        End Try
                        Try
                            ' "D" removes the matching contact, and does nothing when no match was
                            ' found. Every other Mode value updates or creates a contact.
                            If DR("Mode") = "D" Then
                                If Not Item Is Nothing Then
                                    Item.Delete()
                                End If
                            Else
                                If Item Is Nothing Then
                                    Item = Items.Add(Outlook.OlItemType.olContactItem)
                                    UPs_Contacts = Item.UserProperties
                                    UPs_Contacts.Add("ID", Outlook.OlUserPropertyType.olText, True)
                                    UP_Contacts = UPs_Contacts.Item("ID")
                                    UP_Contacts.Value = DR("ClientID")
                                End If
                                ' HandleContactOutlook writes every column, saves the contact and
                                ' records its modification time in the queue file. Its own Finally
                                ' releases Item once before the release loop below runs.
                                HandleContactOutlook(Item, DR)
                            End If
                        Catch ex As Exception
                            RowFailed = True
                        Finally
                            If Not Item Is Nothing Then
                                Do While Marshal.ReleaseComObject(Item) > 0
                                Loop
                            End If
                            If Not Items Is Nothing Then
                                Do While Marshal.ReleaseComObject(Items) > 0
                                Loop
                            End If
                        End Try
                        ' Rows come oldest first, and @TS is the largest TS before the first row
                        ' that failed, deletes included: with TS values 10, 17 and 42 all applied
                        ' it becomes 42, and with 17 failing it stays 10, so the failed change and
                        ' those after it stay queued for the next sync.
                        If Not RowFailed AndAlso DR("TS") > HighestTaskTime Then
                            HighestTaskTime = DR("TS")
                        End If

                    Next

                    ' Runs once after all rows, passing the high-water TS computed in the loop. If
                    ' the first row fails, @TS stays 0.
                    SQLCmd = New SqlCommand("proc_OutlookContactsSyncDelete", SQLConn)
                    SQLCmd.CommandType = CommandType.StoredProcedure
                    SQLCmd.Parameters.AddWithValue("@TS", HighestTaskTime)
                    SQLCmd.Parameters.AddWithValue("@EmpID", s_EmpID)
                    SQLCmd.ExecuteScalar()
                End If

            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "UpdateOutlookContacts", ex.Message)
            MyDebug.HandleError(ex, "Update Outlook Contacts")
        Finally
            If Not Items Is Nothing Then
                Do While Marshal.ReleaseComObject(Items) > 0
                Loop
            End If
            If Not UP_Contacts Is Nothing Then
                Do While Marshal.ReleaseComObject(UP_Contacts) > 0
                Loop
            End If

            If Not UPs_Contacts Is Nothing Then
                Do While Marshal.ReleaseComObject(UPs_Contacts) > 0
                Loop
            End If

            ' The connection is closed and the ADO.NET objects are disposed. The OOM warning
            ' suppression switched on before the loop is turned off and its manager disposed.
            SQLConn.Close()
            SQLCmd.Dispose()
            DS.Dispose()
            DA.Dispose()
            secure.DisableOOMWarnings = False
            secure.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Copies one database row onto Item, saves it, and records its modification time through
    ''' WriteContactLMT. Every text column is joined with "", so a DBNull column writes an empty
    ''' string and clears that Outlook field. Errors are logged and shown, and the Finally releases
    ''' Item once.
    ''' </summary>
    Public Sub HandleContactOutlook(ByRef Item As Outlook._ContactItem, ByVal DR As DataRow)
        'Handles writing Ixrenia Contact to Outlook Contact
        Try

            Item.CustomerID = DR("CustomerID") & ""
            ' Only the four exact strings "Business", "Home", "None" and "Other" change the
            ' selected mailing address. A null or any other value leaves the contact's current
            ' setting.
            If Not DR("SelectedMailingAddress") Is DBNull.Value Then
                Select Case DR("SelectedMailingAddress")
                    Case "Business"
                        Item.SelectedMailingAddress() = Outlook.OlMailingAddress.olBusiness
                    Case "Home"
                        Item.SelectedMailingAddress() = Outlook.OlMailingAddress.olHome
                    Case "None"
                        Item.SelectedMailingAddress() = Outlook.OlMailingAddress.olNone
                    Case "Other"
                        Item.SelectedMailingAddress() = Outlook.OlMailingAddress.olOther
                End Select
            End If
            Item.Title() = DR("Title") & ""
            Item.FirstName() = DR("FirstName") & ""
            Item.MiddleName() = DR("MiddleName") & ""
            Item.LastName() = DR("LastName") & ""
            Item.NickName() = DR("Nickname") & ""
            Item.Spouse() = DR("Spouse") & ""
            Item.CompanyName() = DR("CompanyName") & ""
            Item.JobTitle() = DR("JobTitle") & ""
            Item.BusinessAddressStreet() = DR("BusinessAddressStreet") & ""
            Item.BusinessAddressPostOfficeBox() = DR("BusinessAddressPostOfficeBox") & ""
            Item.BusinessAddressCity() = DR("BusinessAddressCity") & ""
            Item.BusinessAddressState() = DR("BusinessAddressState") & ""
            Item.BusinessAddressPostalCode() = DR("BusinessAddressPostalCode") & ""
            Item.BusinessAddressCountry() = DR("BusinessAddressCountry") & ""
            Item.HomeAddressStreet() = DR("HomeAddressStreet") & ""
            Item.HomeAddressPostOfficeBox() = DR("HomeAddressPostOfficeBox") & ""
            Item.HomeAddressCity() = DR("HomeAddressCity") & ""
            Item.HomeAddressState() = DR("HomeAddressState") & ""
            Item.HomeAddressPostalCode() = DR("HomeAddressPostalCode") & ""
            Item.HomeAddressCountry() = DR("HomeAddressCountry") & ""
            Item.OtherAddressStreet() = DR("OtherAddressStreet") & ""
            Item.OtherAddressPostOfficeBox() = DR("OtherAddressPostOfficeBox") & ""
            Item.OtherAddressCity() = DR("OtherAddressCity") & ""
            Item.OtherAddressState() = DR("OtherAddressState") & ""
            Item.OtherAddressPostalCode() = DR("OtherAddressPostalCode") & ""
            Item.OtherAddressCountry() = DR("OtherAddressCountry") & ""
            Item.AssistantTelephoneNumber() = DR("AssistantTelephoneNumber") & ""
            Item.BusinessFaxNumber() = DR("BusinessFaxNumber") & ""
            Item.BusinessTelephoneNumber() = DR("BusinessTelephoneNumber") & ""
            Item.Business2TelephoneNumber() = DR("Business2TelephoneNumber") & ""
            Item.CallbackTelephoneNumber() = DR("CallbackTelephoneNumber") & ""
            Item.CarTelephoneNumber() = DR("CarTelephoneNumber") & ""
            Item.MobileTelephoneNumber() = DR("MobileTelephoneNumber") & ""
            Item.CompanyMainTelephoneNumber() = DR("CompanyMainTelephoneNumber") & ""
            Item.HomeFaxNumber() = DR("HomeFaxNumber") & ""
            Item.HomeTelephoneNumber() = DR("HomeTelephoneNumber") & ""
            Item.Home2TelephoneNumber() = DR("Home2TelephoneNumber") & ""
            Item.ISDNNumber() = DR("ISDNNumber") & ""
            Item.OtherFaxNumber() = DR("OtherFaxNumber") & ""
            Item.OtherTelephoneNumber() = DR("OtherTelephoneNumber") & ""
            Item.PagerNumber() = DR("PagerNumber") & ""
            Item.PrimaryTelephoneNumber() = DR("PrimaryTelephoneNumber") & ""
            Item.RadioTelephoneNumber() = DR("RadioTelephoneNumber") & ""
            Item.TTYTDDTelephoneNumber() = DR("TTYTDDTelephoneNumber") & ""
            Item.TelexNumber() = DR("TelexNumber") & ""
            Item.AssistantName() = DR("AssistantName") & ""
            ' A date is written only when it is non-null and FixDates accepts it as between the
            ' years 1800 and 4000. Otherwise the contact keeps the date it already had.
            If Not DR("Anniversary") Is DBNull.Value Then
                If Not FixDates(DR("Anniversary")) Is DBNull.Value Then
                    Item.Anniversary = DR("Anniversary")
                End If
            End If
            If Not DR("Birthday") Is DBNull.Value Then
                If Not FixDates(DR("Birthday")) Is DBNull.Value Then
                    Item.Birthday = DR("Birthday")
                End If
            End If
            Item.Email1Address() = DR("Email1Address") & ""
            Item.Email2Address() = DR("Email2Address") & ""
            Item.Email3Address() = DR("Email3Address") & ""
            Item.WebPage() = DR("WebPage") & ""
            Item.Profession() = DR("Profession") & ""
            Item.Initials() = DR("Initials") & ""
            ' Categories is read from the row as given, so the result set from
            ' proc_OutlookContactsSyncUID must include a Categories column, or the indexer throws.
            Item.Categories = DR("Categories") & ""

            ' Save writes the contact and Close with olSave shuts any open inspector on it. The
            ' Format pattern keeps hours and minutes but drops seconds. ReadContactFromQue parses
            ' that text back and filters on it.
            Item.Save()
            Item.Close(Outlook.OlInspectorClose.olSave)
            ' The queue line always carries s_ContactFolderID, whatever folder Item is in.
            ' ReadContactFromQue only replays lines whose folder matches s_ContactFolderID.
            WriteContactLMT(Format(Item.LastModificationTime, "M/d/yyyy h:mm tt"), s_ContactFolderID, Item.EntryID)
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "HandleContactOutlook", ex.Message)
            MyDebug.HandleError(ex, "Handle Outlook Contacts")
        Finally
            ' Item is ByRef and shares its wrapper with the caller. The caller's release loop
            ' therefore starts from a count already reduced by one.
            If Not Item Is Nothing Then
                Marshal.ReleaseComObject(Item)
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Replaces m_DT with a contact table. Text columns are typed as SqlString, while ID, EmpID and
    ''' the date columns use CLR types. Any folder rows m_DT held before are dropped from the field.
    ''' </summary>
    Private Sub BuildDataTable()
        m_DT = New DataTable()
        m_DT.Columns.Add("EmpID", GetType(Integer))
        m_DT.Columns.Add("ID", GetType(Integer))
        m_DT.Columns.Add("CustomerID", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("LastModificationTime", GetType(DateTime))
        m_DT.Columns.Add("SelectedMailingAddress", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("Title", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("FirstName", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("MiddleName", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("LastName", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("Nickname", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("Spouse", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("CompanyName", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("JobTitle", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("BusinessAddressStreet", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("BusinessAddressPostOfficeBox", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("BusinessAddressCity", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("BusinessAddressState", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("BusinessAddressPostalCode", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("BusinessAddressCountry", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("HomeAddressStreet", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("HomeAddressPostOfficeBox", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("HomeAddressCity", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("HomeAddressState", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("HomeAddressPostalCode", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("HomeAddressCountry", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("OtherAddressStreet", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("OtherAddressPostOfficeBox", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("OtherAddressCity", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("OtherAddressState", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("OtherAddressPostalCode", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("OtherAddressCountry", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("AssistantTelephoneNumber", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("BusinessFaxNumber", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("BusinessTelephoneNumber", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("Business2TelephoneNumber", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("CallbackTelephoneNumber", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("CarTelephoneNumber", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("MobileTelephoneNumber", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("CompanyMainTelephoneNumber", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("HomeFaxNumber", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("HomeTelephoneNumber", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("Home2TelephoneNumber", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("ISDNNumber", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("OtherFaxNumber", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("OtherTelephoneNumber", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("PagerNumber", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("PrimaryTelephoneNumber", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("RadioTelephoneNumber", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("TTYTDm_DTelephoneNumber", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("TelexNumber", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("AssistantName", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("Anniversary", GetType(DateTime))
        m_DT.Columns.Add("Birthday", GetType(DateTime))
        m_DT.Columns.Add("Email1Address", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("Email2Address", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("Email3Address", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("WebPage", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("Profession", GetType(SqlTypes.SqlString))
        m_DT.Columns.Add("Initials", GetType(SqlTypes.SqlString))
    End Sub

    ''' <summary>
    ''' Turns Outlook's comma-separated categories into a sorted ", " list. With no comma, the text
    ''' is returned unchanged; with commas, the parts are split, sorted, trimmed and joined, so
    ''' "Work,Family" becomes "Family, Work". Nothing gives DBNull.
    ''' </summary>
    Public Function BuildOLToJxClassifications(ByVal TheValue As Object, ByVal TheLen As Integer)
        Dim categoriesText As String
        Dim strJX As String
        Dim GotOLs As ArrayList
        Dim StartJX As String
        If TheValue Is Nothing Then
            BuildOLToJxClassifications = DBNull.Value
        Else
            categoriesText = TheValue.ToString
            StartJX = categoriesText
            strJX = ""
            Try
                If categoriesText.Contains(",") Then
                    GotOLs = New ArrayList
                    GotOLs.AddRange(categoriesText.Split(","))
                    GotOLs.Sort()
                    For Each Item As String In GotOLs
                        ' Joining stops before the result reaches 500 characters, and StartJX
                        ' keeps the last join that stayed under that size. If the first part alone
                        ' is 500 or longer, StartJX still holds the original unsorted text.
                        If strJX = "" Then
                            strJX = strJX & Item.Trim
                        Else
                            strJX = strJX & ", " & Item.Trim
                        End If
                        If strJX.Length >= 500 Then Exit For
                        StartJX = strJX
                    Next
                End If
                BuildOLToJxClassifications = StartJX
            Catch ex As Exception
                BuildOLToJxClassifications = DBNull.Value
            End Try
        End If
    End Function

    ''' <summary>
    ''' Merges JXstr into OLstr. An empty OLstr returns JXstr unchanged, and an exception such as a
    ''' Nothing JXstr returns "".
    ''' </summary>
    Public Function AddOLClassifications(ByVal JXstr As String, ByVal OLstr As String)
        Dim GotOLs As ArrayList
        Dim HoldStr As String
        If OLstr = "" Then
            AddOLClassifications = JXstr
        Else
            HoldStr = OLstr
            Try
                ' Each comma-separated part of JXstr is appended unless OLstr already contains it
                ' as a substring. So "Art" counts as present in "Artists". With JXstr "A,B" and
                ' OLstr "B", the result is "B, A".
                If JXstr.Contains(",") Then
                    GotOLs = New ArrayList
                    GotOLs.AddRange(JXstr.Split(","))
                    For Each Str As String In GotOLs
                        If HoldStr.Contains(Str) = False Then
                            HoldStr = HoldStr & ", " & Str.Trim
                        End If
                    Next
                Else
                    ' Without a comma in JXstr, no duplicate test is made and JXstr goes first. So
                    ' JXstr "B" and OLstr "B" give "B, B".
                    HoldStr = JXstr & ", " & OLstr
                End If
                AddOLClassifications = HoldStr
            Catch ex As Exception
                AddOLClassifications = ""
            End Try
        End If
    End Function

    ''' <summary>
    ''' Sends one Outlook contact to the database and returns True or False. False makes
    ''' ReadContactFromQue stop replaying. The checks below return False for a missing connection
    ''' string, a "_JXTEMP" name prefix, private sensitivity or a failed connection. A contact whose
    ''' ID already exists in tblOutlookContactsSync returns True with nothing written. Otherwise it
    ''' is inserted and tagged with the new ID.
    ''' </summary>
    Public Function HandleContactJX(ByVal Item As Outlook._ContactItem, ByVal IsFromQue As Boolean)
        'Handles writing data from Contacts to the Temp table and then pulls the ClientID field back to write to the Outlook Item UserProperty ID
        If s_ConnectionString = "" Then
            Marshal.ReleaseComObject _
                (Item)
            Return False
        End If
        Try
            ' The prefix test upper-cases FullName first, so "_jxtemp" and "_JXTemp" names are
            ' skipped as well.
            If Not Item.FullName Is Nothing AndAlso Item.FullName.ToUpper.StartsWith("_JXTEMP") Then
                Marshal.ReleaseComObject _
                (Item)
                Return False
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "HandleContactJX", "The Following Error was thrown importing Ixrenia Contact to Outlook:" & vbCrLf & ex.Message)
            Return False
        End Try
        ' Contacts marked private in Outlook are logged by name and never sent to the database.
        If Item.Sensitivity = Outlook.OlSensitivity.olPrivate Then
            MyDebug.HandleLogMsg("Sensitivity", "HandleContactJX", Item.FullName)
            Marshal.ReleaseComObject _
                (Item)
            Return False
        End If

        Dim SQLConn As New SqlConnection(s_ConnectionString)
        Dim SQLCmd As SqlCommand = Nothing
        Dim UP_Contacts As Outlook.UserProperty = Nothing
        Dim UPs_Contacts As Outlook.UserProperties = Nothing
        Try
            SQLConn.Open()
        Catch ex As Exception
            Marshal.ReleaseComObject _
                (Item)
            Return False
        End Try

        Try
            True_Add_In = True 'because If the Item Is from Ixrenia into Outlook then We are iterating so we must Catch the Deleted Date in Again event Handler
            Dim ClientID As Long = 0
            Dim ContactExists As Boolean = False
            ' UserProperties.Item returns Nothing for a name that is not defined, which is what
            ' the ID test relies on. The ID text is converted to Long, and non-numeric text throws
            ' into the outer catch, which returns False.
            UPs_Contacts = Item.UserProperties
            If Not UPs_Contacts.Item("ID") Is Nothing Then
                UP_Contacts = UPs_Contacts.Item("ID")
                ClientID = UP_Contacts.Value
                Dim SQLCmdTemp As New SqlCommand("Select ClientID From  dbo.tblOutlookContactsSync Where ClientID = @ClientID AND EmpID = @EmpID", SQLConn)
                SQLCmdTemp.CommandType = CommandType.Text
                SQLCmdTemp.Parameters.AddWithValue("@ClientID", ClientID)
                SQLCmdTemp.Parameters.AddWithValue("@EmpID", s_EmpID)
                Dim SQLA As New SqlDataAdapter
                Dim DS As New DataSet
                SQLA.SelectCommand = SQLCmdTemp
                SQLA.Fill(DS)
                If DS.Tables.Count > 0 Then
                    If DS.Tables(0).Rows.Count > 0 Then
                        ContactExists = True
                    End If
                End If
            End If
            ' Contacts without an ID property keep ClientID 0 and always take the insert path.
            ' Tagged contacts take it only when no sync row exists for that ClientID and EmpID.
            If Not ContactExists Then

                SQLCmd = New SqlCommand("proc_OutlookContactsSyncInsertTemp", SQLConn)
                SQLCmd.CommandType = CommandType.StoredProcedure
                ' A ReturnValue parameter receives the procedure's RETURN code whatever its name.
                ' That is why it can share the name @ClientID with the input parameter added two
                ' lines below.
                Dim SQLP_NewID As New SqlParameter("@ClientID", SqlDbType.Int)
                SQLP_NewID.Direction = ParameterDirection.ReturnValue
                SQLCmd.Parameters.Add(SQLP_NewID)
                SQLCmd.Parameters.AddWithValue("@EmpID", s_EmpID)
                SQLCmd.Parameters.AddWithValue("@ClientID", ClientID)
                ' FixNulls cuts text to each column's length, so a 60-character nickname is sent
                ' as its first 50 characters. FixDates sends NULL for dates outside the years 1800
                ' to 4000.
                SQLCmd.Parameters.AddWithValue("@CustomerID", FixNulls(Item.CustomerID, "string", 50))
                SQLCmd.Parameters.AddWithValue("@LastModificationTime", FixDates(Item.LastModificationTime))
                ' When the mailing-address setting is none of the four listed values, no
                ' @SelectedMailingAddress parameter is sent at all.
                Select Case Item.SelectedMailingAddress
                    Case Outlook.OlMailingAddress.olBusiness
                        SQLCmd.Parameters.AddWithValue("@SelectedMailingAddress", "Business")
                    Case Outlook.OlMailingAddress.olHome
                        SQLCmd.Parameters.AddWithValue("@SelectedMailingAddress", "Home")
                    Case Outlook.OlMailingAddress.olNone
                        SQLCmd.Parameters.AddWithValue("@SelectedMailingAddress", "None")
                    Case Outlook.OlMailingAddress.olOther
                        SQLCmd.Parameters.AddWithValue("@SelectedMailingAddress", "Other")
                End Select
                SQLCmd.Parameters.AddWithValue("@Title", FixNulls(Item.Title, "string", 255))
                SQLCmd.Parameters.AddWithValue("@FirstName", FixNulls(Item.FirstName, "string", 255))
                SQLCmd.Parameters.AddWithValue("@MiddleName", FixNulls(Item.MiddleName, "string", 255))
                SQLCmd.Parameters.AddWithValue("@LastName", FixNulls(Item.LastName, "string", 255))
                SQLCmd.Parameters.AddWithValue("@Nickname", FixNulls(Item.NickName, "string", 50))
                SQLCmd.Parameters.AddWithValue("@Spouse", FixNulls(Item.Spouse, "string", 50))
                SQLCmd.Parameters.AddWithValue("@CompanyName", FixNulls(Item.CompanyName, "string", 255))
                SQLCmd.Parameters.AddWithValue("@JobTitle", FixNulls(Item.JobTitle, "string", 255))
                SQLCmd.Parameters.AddWithValue("@BusinessAddressStreet", FixNulls(Item.BusinessAddressStreet, "string", 255))
                SQLCmd.Parameters.AddWithValue("@BusinessAddressPostOfficeBox", FixNulls(Item.BusinessAddressPostOfficeBox, "string", 255))
                SQLCmd.Parameters.AddWithValue("@BusinessAddressCity", FixNulls(Item.BusinessAddressCity, "string", 255))
                SQLCmd.Parameters.AddWithValue("@BusinessAddressState", FixNulls(Item.BusinessAddressState, "string", 255))
                SQLCmd.Parameters.AddWithValue("@BusinessAddressPostalCode", FixNulls(Item.BusinessAddressPostalCode, "string", 255))
                SQLCmd.Parameters.AddWithValue("@BusinessAddressCountry", FixNulls(Item.BusinessAddressCountry, "string", 255))
                SQLCmd.Parameters.AddWithValue("@HomeAddressStreet", FixNulls(Item.HomeAddressStreet, "string", 255))
                SQLCmd.Parameters.AddWithValue("@HomeAddressPostOfficeBox", FixNulls(Item.HomeAddressPostOfficeBox, "string", 255))
                SQLCmd.Parameters.AddWithValue("@HomeAddressCity", FixNulls(Item.HomeAddressCity, "string", 255))
                SQLCmd.Parameters.AddWithValue("@HomeAddressState", FixNulls(Item.HomeAddressState, "string", 255))
                SQLCmd.Parameters.AddWithValue("@HomeAddressPostalCode", FixNulls(Item.HomeAddressPostalCode, "string", 255))
                SQLCmd.Parameters.AddWithValue("@HomeAddressCountry", FixNulls(Item.HomeAddressCountry, "string", 255))
                SQLCmd.Parameters.AddWithValue("@OtherAddressStreet", FixNulls(Item.OtherAddressStreet, "string", 255))
                SQLCmd.Parameters.AddWithValue("@OtherAddressPostOfficeBox", FixNulls(Item.OtherAddressPostOfficeBox, "string", 255))
                SQLCmd.Parameters.AddWithValue("@OtherAddressCity", FixNulls(Item.OtherAddressCity, "string", 255))
                SQLCmd.Parameters.AddWithValue("@OtherAddressState", FixNulls(Item.OtherAddressState, "string", 255))
                SQLCmd.Parameters.AddWithValue("@OtherAddressPostalCode", FixNulls(Item.OtherAddressPostalCode, "string", 255))
                SQLCmd.Parameters.AddWithValue("@OtherAddressCountry", FixNulls(Item.OtherAddressCountry, "string", 255))
                SQLCmd.Parameters.AddWithValue("@AssistantTelephoneNumber", FixNulls(Item.AssistantTelephoneNumber, "string", 255))
                SQLCmd.Parameters.AddWithValue("@BusinessFaxNumber", FixNulls(Item.BusinessFaxNumber, "string", 255))
                SQLCmd.Parameters.AddWithValue("@BusinessTelephoneNumber", FixNulls(Item.BusinessTelephoneNumber, "string", 255))
                SQLCmd.Parameters.AddWithValue("@Business2TelephoneNumber", FixNulls(Item.Business2TelephoneNumber, "string", 255))
                SQLCmd.Parameters.AddWithValue("@CallbackTelephoneNumber", FixNulls(Item.CallbackTelephoneNumber, "string", 255))
                SQLCmd.Parameters.AddWithValue("@CarTelephoneNumber", FixNulls(Item.CarTelephoneNumber, "string", 255))
                SQLCmd.Parameters.AddWithValue("@MobileTelephoneNumber", FixNulls(Item.MobileTelephoneNumber, "string", 255))
                SQLCmd.Parameters.AddWithValue("@CompanyMainTelephoneNumber", FixNulls(Item.CompanyMainTelephoneNumber, "string", 255))
                SQLCmd.Parameters.AddWithValue("@HomeFaxNumber", FixNulls(Item.HomeFaxNumber, "string", 255))
                SQLCmd.Parameters.AddWithValue("@HomeTelephoneNumber", FixNulls(Item.HomeTelephoneNumber, "string", 255))
                SQLCmd.Parameters.AddWithValue("@Home2TelephoneNumber", FixNulls(Item.Home2TelephoneNumber, "string", 255))
                SQLCmd.Parameters.AddWithValue("@ISDNNumber", FixNulls(Item.ISDNNumber, "string", 255))
                SQLCmd.Parameters.AddWithValue("@OtherFaxNumber", FixNulls(Item.OtherFaxNumber, "string", 255))
                SQLCmd.Parameters.AddWithValue("@OtherTelephoneNumber", FixNulls(Item.OtherTelephoneNumber, "string", 255))
                SQLCmd.Parameters.AddWithValue("@PagerNumber", FixNulls(Item.PagerNumber, "string", 255))
                SQLCmd.Parameters.AddWithValue("@PrimaryTelephoneNumber", FixNulls(Item.PrimaryTelephoneNumber, "string", 255))
                SQLCmd.Parameters.AddWithValue("@RadioTelephoneNumber", FixNulls(Item.RadioTelephoneNumber, "string", 255))
                SQLCmd.Parameters.AddWithValue("@TTYTDDTelephoneNumber", FixNulls(Item.TTYTDDTelephoneNumber, "string", 255))
                SQLCmd.Parameters.AddWithValue("@TelexNumber", FixNulls(Item.TelexNumber, "string", 255))
                SQLCmd.Parameters.AddWithValue("@AssistantName", FixNulls(Item.AssistantName, "string", 255))
                ' Outlook's placeholder for an empty date lies beyond FixDates' upper bound, so an
                ' unset anniversary or birthday is sent as NULL.
                SQLCmd.Parameters.AddWithValue("@Anniversary", FixDates(Item.Anniversary))
                SQLCmd.Parameters.AddWithValue("@Birthday", FixDates(Item.Birthday))
                SQLCmd.Parameters.AddWithValue("@Email1Address", FixNulls(Item.Email1Address, "string", 100))
                SQLCmd.Parameters.AddWithValue("@Email2Address", FixNulls(Item.Email2Address, "string", 100))
                SQLCmd.Parameters.AddWithValue("@Email3Address", FixNulls(Item.Email3Address, "string", 100))
                SQLCmd.Parameters.AddWithValue("@WebPage", FixNulls(Item.WebPage, "string", 255))
                SQLCmd.Parameters.AddWithValue("@Profession", FixNulls(Item.Profession, "string", 50))
                SQLCmd.Parameters.AddWithValue("@Initials", FixNulls(Item.Initials, "string", 6))
                ' Categories are sorted and capped by BuildOLToJxClassifications before being sent
                ' as @Classification.
                SQLCmd.Parameters.AddWithValue("@Classification", BuildOLToJxClassifications(Item.Categories, 500))

                SQLCmd.ExecuteNonQuery()
                ' A zero return code writes no tag. A contact that already has an ID property is
                ' not re-tagged even when a new ID comes back.
                If SQLP_NewID.Value <> 0 Then
                    UPs_Contacts = Item.UserProperties
                    If UPs_Contacts.Item("ID") Is Nothing Then
                        UPs_Contacts.Add("ID", Outlook.OlUserPropertyType.olText, True)
                        UP_Contacts = UPs_Contacts.Item("ID")
                        UP_Contacts.Value = SQLP_NewID.Value.ToString
                        ' "restricted" is set to "0" for every contact tagged here.
                        ' ClearFolderByRestricted deletes contacts by this property's value, and
                        ' Save makes both properties persist.
                        UPs_Contacts.Add("restricted", Outlook.OlUserPropertyType.olText, True)
                        UP_Contacts = UPs_Contacts.Item("restricted")
                        UP_Contacts.Value = "0"
                        Item.Save()
                    End If
                End If
                ' The queue file is updated only on the insert path. Contacts skipped as already
                ' synced leave it untouched.
                WriteContactLMT(Format(Item.LastModificationTime, "M/d/yyyy h:mm tt"), s_ContactFolderID, Item.EntryID)
            End If
            Return True
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "HandleContactJX", ex.Message & vbCrLf & ex.StackTrace)
            MyDebug.HandleError(ex, "Handle Ixrenia Contacts")
            Return False
        Finally
            ' Item is released to zero here on every path through the main Try, so callers must
            ' not use Item after this returns.
            If Not SQLConn.State = ConnectionState.Closed Then
                SQLConn.Close()
            End If
            SQLConn.Dispose()
            If Not SQLCmd Is Nothing Then
                SQLCmd.Dispose()
            End If
            If Not Item Is Nothing Then
                Do While Marshal.ReleaseComObject(Item) > 0
                Loop
            End If
            If Not UP_Contacts Is Nothing Then
                Do While Marshal.ReleaseComObject(UP_Contacts) > 0
                Loop
            End If
            If Not UPs_Contacts Is Nothing Then
                Do While Marshal.ReleaseComObject(UPs_Contacts) > 0
                Loop
            End If

        End Try
    End Function
    ''' <summary>
    ''' Nothing becomes DBNull, "string" values are cut with Left, and any other value passes
    ''' through unchanged. Left("Jonathan", 6) gives "Jonath", a shorter string comes back whole,
    ''' and "" stays "" rather than becoming DBNull.
    ''' </summary>
    Private Function FixNulls(ByVal TheValue As Object, ByVal TheType As String, ByVal TheLen As Integer)
        'Handles D) and Nulls for Extract
        If TheValue Is Nothing Then
            FixNulls = DBNull.Value
        Else
            If TheType = "string" Then
                FixNulls = Left(CStr(TheValue), TheLen)
            Else
                FixNulls = TheValue
            End If
        End If
    End Function

    Public Sub ClearFolder(ByRef MyFolder As Outlook.MAPIFolder)
        Dim I As Integer = 0
        If MyFolder.DefaultItemType = Outlook.OlItemType.olContactItem Then
            For I = MyFolder.Items.Count To 1 Step -1
                MyFolder.Items.Remove(I)
            Next
        End If
        Marshal.ReleaseComObject(MyFolder)
    End Sub

    ''' <summary>
    ''' Deletes every item whose "restricted" user property equals the given text, which is placed
    ''' inside single quotes in the filter. Errors are swallowed without logging. MyFolder is
    ''' released in the Finally, so the caller's folder wrapper is used up as well.
    ''' </summary>
    Public Sub ClearFolderByRestricted(ByRef MyFolder As Outlook.MAPIFolder, ByVal Restricted As String)
        Dim Item As Outlook._ContactItem = Nothing
        Dim Items As Object = Nothing
        Try
            Items = MyFolder.Items.Restrict("[restricted] = '" & Restricted & "'")
            For Each Item In Items
                Item.Delete()
            Next
        Catch ex As Exception
        Finally
            If Not Item Is Nothing Then
                Marshal.ReleaseComObject(Item)
            End If

            If Not MyFolder Is Nothing Then
                Marshal.ReleaseComObject(MyFolder)
            End If

            If Not Items Is Nothing Then
                Marshal.ReleaseComObject(Items)
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Replaces the employee's rows in tblOutlookContactsSync with a snapshot of the default
    ''' Contacts folder. Only items modified after the fixed cutoff in Restriction are included. The
    ''' delete runs before the items are read, so a failure after it leaves that employee with no
    ''' rows. Success and failure are reported only by message box.
    ''' </summary>
    Public Function BulkContactExport()
        If s_ConnectionString = "" Then Return False
        Dim DT As New DataTable
        DT.Columns.Add("EmpID", GetType(Integer))
        DT.Columns.Add("ClientID", GetType(Integer))
        DT.Columns.Add("CustomerID", GetType(String))
        DT.Columns.Add("EntryID", GetType(String))
        DT.Columns.Add("StoreID", GetType(String))
        DT.Columns.Add("LastModificationTime", GetType(DateTime))
        DT.Columns.Add("SelectedMailingAddress", GetType(String))
        DT.Columns.Add("Title", GetType(String))
        DT.Columns.Add("FirstName", GetType(String))
        DT.Columns.Add("MiddleName", GetType(String))
        DT.Columns.Add("LastName", GetType(String))
        DT.Columns.Add("Nickname", GetType(String))
        DT.Columns.Add("Spouse", GetType(String))
        DT.Columns.Add("CompanyName", GetType(String))
        DT.Columns.Add("JobTitle", GetType(String))
        DT.Columns.Add("BusinessAddressStreet", GetType(String))
        DT.Columns.Add("BusinessAddressPostOfficeBox", GetType(String))
        DT.Columns.Add("BusinessAddressCity", GetType(String))
        DT.Columns.Add("BusinessAddressState", GetType(String))
        DT.Columns.Add("BusinessAddressPostalCode", GetType(String))
        DT.Columns.Add("BusinessAddressCountry", GetType(String))
        DT.Columns.Add("HomeAddressStreet", GetType(String))
        DT.Columns.Add("HomeAddressPostOfficeBox", GetType(String))
        DT.Columns.Add("HomeAddressCity", GetType(String))
        DT.Columns.Add("HomeAddressState", GetType(String))
        DT.Columns.Add("HomeAddressPostalCode", GetType(String))
        DT.Columns.Add("HomeAddressCountry", GetType(String))
        DT.Columns.Add("OtherAddressStreet", GetType(String))
        DT.Columns.Add("OtherAddressPostOfficeBox", GetType(String))
        DT.Columns.Add("OtherAddressCity", GetType(String))
        DT.Columns.Add("OtherAddressState", GetType(String))
        DT.Columns.Add("OtherAddressPostalCode", GetType(String))
        DT.Columns.Add("OtherAddressCountry", GetType(String))
        DT.Columns.Add("AssistantTelephoneNumber", GetType(String))
        DT.Columns.Add("BusinessFaxNumber", GetType(String))
        DT.Columns.Add("BusinessTelephoneNumber", GetType(String))
        DT.Columns.Add("Business2TelephoneNumber", GetType(String))
        DT.Columns.Add("CallbackTelephoneNumber", GetType(String))
        DT.Columns.Add("CarTelephoneNumber", GetType(String))
        DT.Columns.Add("MobileTelephoneNumber", GetType(String))
        DT.Columns.Add("CompanyMainTelephoneNumber", GetType(String))
        DT.Columns.Add("HomeFaxNumber", GetType(String))
        DT.Columns.Add("HomeTelephoneNumber", GetType(String))
        DT.Columns.Add("Home2TelephoneNumber", GetType(String))
        DT.Columns.Add("ISDNNumber", GetType(String))
        DT.Columns.Add("OtherFaxNumber", GetType(String))
        DT.Columns.Add("OtherTelephoneNumber", GetType(String))
        DT.Columns.Add("PagerNumber", GetType(String))
        DT.Columns.Add("PrimaryTelephoneNumber", GetType(String))
        DT.Columns.Add("RadioTelephoneNumber", GetType(String))
        DT.Columns.Add("TTYTDDTelephoneNumber", GetType(String))
        DT.Columns.Add("TelexNumber", GetType(String))
        DT.Columns.Add("AssistantName", GetType(String))
        DT.Columns.Add("Anniversary", GetType(DateTime))
        DT.Columns.Add("Birthday", GetType(DateTime))
        DT.Columns.Add("Email1Address", GetType(String))
        DT.Columns.Add("Email2Address", GetType(String))
        DT.Columns.Add("Email3Address", GetType(String))
        DT.Columns.Add("WebPage", GetType(String))
        DT.Columns.Add("Profession", GetType(String))
        DT.Columns.Add("Initials", GetType(String))


        Dim secure As New AddinExpress.Outlook.SecurityManager
        secure.DisableOOMWarnings = True
        ' The default Contacts folder is read through this Application's MAPI namespace, and
        ' StoreID for every row is taken from that folder.
        Dim TheApp As Outlook.Application = New Outlook.Application()
        Dim TheItem As Outlook.ContactItem = TheApp.CreateItem(Outlook.OlItemType.olContactItem)
        Dim TheFolder As Outlook.MAPIFolder
        Dim TheOnamespace As Outlook.NameSpace = TheApp.GetNamespace("MAPI")
        TheFolder = TheOnamespace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts)
        Dim Restriction = "[LastModificationTime] > '1/1/2007'"
        Dim Items = TheFolder.Items.Restrict(Restriction)
        Dim Item As Outlook._ContactItem = Nothing
        Dim SQLConn As New SqlConnection(s_ConnectionString)
        Try
            SQLConn.Open()
            Dim SQLCmd As SqlCommand = New SqlCommand("delete from tblOutlookContactsSync WHERE EmpID = @EmpID", SQLConn)
            SQLCmd.CommandType = CommandType.Text
            SQLCmd.Parameters.AddWithValue("@EmpID", s_EmpID)
            SQLCmd.ExecuteNonQuery()
            SQLCmd.Dispose()
            Dim MyTimer As New Stopwatch()
            MyTimer.Start()

            For Each Item In Items
                Dim myNewRecord = DT.Rows.Add()
                myNewRecord.BeginEdit()
                myNewRecord.Item("EmpID") = s_EmpID
                ' Contacts without an ID property are exported with ClientID 0. ID text is
                ' converted into the Integer column, so a non-numeric value throws and ends the
                ' export in the catch.
                If Item.UserProperties.Item("ID") Is Nothing Then
                    myNewRecord.Item("ClientID") = 0
                Else
                    myNewRecord.Item("ClientID") = Item.UserProperties.Item("ID").Value
                End If
                myNewRecord.Item("EntryID") = Item.EntryID
                myNewRecord.Item("StoreID") = TheFolder.StoreID
                myNewRecord.Item("CustomerID") = Item.CustomerID
                myNewRecord.Item("LastModificationTime") = Item.LastModificationTime
                myNewRecord.Item("SelectedMailingAddress") = Item.SelectedMailingAddress
                myNewRecord.Item("Title") = Item.Title
                myNewRecord.Item("FirstName") = Item.FirstName
                myNewRecord.Item("MiddleName") = Item.MiddleName
                myNewRecord.Item("LastName") = Item.LastName
                myNewRecord.Item("Nickname") = Item.NickName
                myNewRecord.Item("Spouse") = Item.Spouse
                myNewRecord.Item("CompanyName") = Item.CompanyName
                myNewRecord.Item("JobTitle") = Item.JobTitle
                myNewRecord.Item("BusinessAddressStreet") = Item.BusinessAddressStreet
                myNewRecord.Item("BusinessAddressPostOfficeBox") = Item.BusinessAddressPostOfficeBox
                myNewRecord.Item("BusinessAddressCity") = Item.BusinessAddressCity
                myNewRecord.Item("BusinessAddressState") = Item.BusinessAddressState
                myNewRecord.Item("BusinessAddressPostalCode") = Item.BusinessAddressPostalCode
                myNewRecord.Item("BusinessAddressCountry") = Item.BusinessAddressCountry
                myNewRecord.Item("HomeAddressStreet") = Item.HomeAddressStreet
                myNewRecord.Item("HomeAddressPostOfficeBox") = Item.HomeAddressPostOfficeBox
                myNewRecord.Item("HomeAddressCity") = Item.HomeAddressCity
                myNewRecord.Item("HomeAddressState") = Item.HomeAddressState
                myNewRecord.Item("HomeAddressPostalCode") = Item.HomeAddressPostalCode
                myNewRecord.Item("HomeAddressCountry") = Item.HomeAddressCountry
                myNewRecord.Item("OtherAddressStreet") = Item.OtherAddressStreet
                myNewRecord.Item("OtherAddressPostOfficeBox") = Item.OtherAddressPostOfficeBox
                myNewRecord.Item("OtherAddressCity") = Item.OtherAddressCity
                myNewRecord.Item("OtherAddressState") = Item.OtherAddressState
                myNewRecord.Item("OtherAddressPostalCode") = Item.OtherAddressPostalCode
                myNewRecord.Item("OtherAddressCountry") = Item.OtherAddressCountry
                myNewRecord.Item("AssistantTelephoneNumber") = Item.AssistantTelephoneNumber
                myNewRecord.Item("BusinessFaxNumber") = Item.BusinessFaxNumber
                myNewRecord.Item("BusinessTelephoneNumber") = Item.BusinessTelephoneNumber
                myNewRecord.Item("Business2TelephoneNumber") = Item.Business2TelephoneNumber
                myNewRecord.Item("CallbackTelephoneNumber") = Item.CallbackTelephoneNumber
                myNewRecord.Item("CarTelephoneNumber") = Item.CarTelephoneNumber
                myNewRecord.Item("MobileTelephoneNumber") = Item.MobileTelephoneNumber
                myNewRecord.Item("CompanyMainTelephoneNumber") = Item.CompanyMainTelephoneNumber
                myNewRecord.Item("HomeFaxNumber") = Item.HomeFaxNumber
                myNewRecord.Item("HomeTelephoneNumber") = Item.HomeTelephoneNumber
                myNewRecord.Item("Home2TelephoneNumber") = Item.Home2TelephoneNumber
                myNewRecord.Item("ISDNNumber") = Item.ISDNNumber
                myNewRecord.Item("OtherFaxNumber") = Item.OtherFaxNumber
                myNewRecord.Item("OtherTelephoneNumber") = Item.OtherTelephoneNumber
                myNewRecord.Item("PagerNumber") = Item.PagerNumber
                myNewRecord.Item("PrimaryTelephoneNumber") = Item.PrimaryTelephoneNumber
                myNewRecord.Item("RadioTelephoneNumber") = Item.RadioTelephoneNumber
                myNewRecord.Item("TTYTDDTelephoneNumber") = Item.TTYTDDTelephoneNumber
                myNewRecord.Item("TelexNumber") = Item.TelexNumber
                myNewRecord.Item("AssistantName") = Item.AssistantName
                ' FixDates turns out-of-range or missing dates into DBNull, which the DateTime
                ' columns accept as null.
                myNewRecord.Item("Anniversary") = FixDates(Item.Anniversary)
                myNewRecord.Item("Birthday") = FixDates(Item.Birthday)
                myNewRecord.Item("Email1Address") = Item.Email1Address
                myNewRecord.Item("Email2Address") = Item.Email2Address
                myNewRecord.Item("Email3Address") = Item.Email3Address
                myNewRecord.Item("WebPage") = Item.WebPage
                myNewRecord.Item("Profession") = Item.Profession
                myNewRecord.Item("Initials") = Item.Initials
                myNewRecord.EndEdit()
            Next
            ' Columns are mapped by name, so DT's column order does not need to match the table.
            ' BatchSize 500 sends the rows in batches of 500 over the connection already opened
            ' for the delete.
            Dim sqlBuld = New SqlBulkCopy(SQLConn)
            sqlBuld.DestinationTableName = "tblOutlookContactsSync"
            sqlBuld.ColumnMappings.Add("EmpID", "EmpID")
            sqlBuld.ColumnMappings.Add("ClientID", "ClientID")
            sqlBuld.ColumnMappings.Add("CustomerID", "CustomerID")
            sqlBuld.ColumnMappings.Add("EntryID", "EntryID")
            sqlBuld.ColumnMappings.Add("StoreID", "StoreID")
            sqlBuld.ColumnMappings.Add("LastModificationTime", "LastModificationTime")
            sqlBuld.ColumnMappings.Add("SelectedMailingAddress", "SelectedMailingAddress")
            sqlBuld.ColumnMappings.Add("Title", "Title")
            sqlBuld.ColumnMappings.Add("FirstName", "FirstName")
            sqlBuld.ColumnMappings.Add("MiddleName", "MiddleName")
            sqlBuld.ColumnMappings.Add("LastName", "LastName")
            sqlBuld.ColumnMappings.Add("Nickname", "Nickname")
            sqlBuld.ColumnMappings.Add("Spouse", "Spouse")
            sqlBuld.ColumnMappings.Add("CompanyName", "CompanyName")
            sqlBuld.ColumnMappings.Add("JobTitle", "JobTitle")
            sqlBuld.ColumnMappings.Add("BusinessAddressStreet", "BusinessAddressStreet")
            sqlBuld.ColumnMappings.Add("BusinessAddressPostOfficeBox", "BusinessAddressPostOfficeBox")
            sqlBuld.ColumnMappings.Add("BusinessAddressCity", "BusinessAddressCity")
            sqlBuld.ColumnMappings.Add("BusinessAddressState", "BusinessAddressState")
            sqlBuld.ColumnMappings.Add("BusinessAddressPostalCode", "BusinessAddressPostalCode")
            sqlBuld.ColumnMappings.Add("BusinessAddressCountry", "BusinessAddressCountry")
            sqlBuld.ColumnMappings.Add("HomeAddressStreet", "HomeAddressStreet")
            sqlBuld.ColumnMappings.Add("HomeAddressPostOfficeBox", "HomeAddressPostOfficeBox")
            sqlBuld.ColumnMappings.Add("HomeAddressCity", "HomeAddressCity")
            sqlBuld.ColumnMappings.Add("HomeAddressState", "HomeAddressState")
            sqlBuld.ColumnMappings.Add("HomeAddressPostalCode", "HomeAddressPostalCode")
            sqlBuld.ColumnMappings.Add("HomeAddressCountry", "HomeAddressCountry")
            sqlBuld.ColumnMappings.Add("OtherAddressStreet", "OtherAddressStreet")
            sqlBuld.ColumnMappings.Add("OtherAddressPostOfficeBox", "OtherAddressPostOfficeBox")
            sqlBuld.ColumnMappings.Add("OtherAddressCity", "OtherAddressCity")
            sqlBuld.ColumnMappings.Add("OtherAddressState", "OtherAddressState")
            sqlBuld.ColumnMappings.Add("OtherAddressPostalCode", "OtherAddressPostalCode")
            sqlBuld.ColumnMappings.Add("OtherAddressCountry", "OtherAddressCountry")
            sqlBuld.ColumnMappings.Add("AssistantTelephoneNumber", "AssistantTelephoneNumber")
            sqlBuld.ColumnMappings.Add("BusinessFaxNumber", "BusinessFaxNumber")
            sqlBuld.ColumnMappings.Add("BusinessTelephoneNumber", "BusinessTelephoneNumber")
            sqlBuld.ColumnMappings.Add("Business2TelephoneNumber", "Business2TelephoneNumber")
            sqlBuld.ColumnMappings.Add("CallbackTelephoneNumber", "CallbackTelephoneNumber")
            sqlBuld.ColumnMappings.Add("CarTelephoneNumber", "CarTelephoneNumber")
            sqlBuld.ColumnMappings.Add("MobileTelephoneNumber", "MobileTelephoneNumber")
            sqlBuld.ColumnMappings.Add("CompanyMainTelephoneNumber", "CompanyMainTelephoneNumber")
            sqlBuld.ColumnMappings.Add("HomeFaxNumber", "HomeFaxNumber")
            sqlBuld.ColumnMappings.Add("HomeTelephoneNumber", "HomeTelephoneNumber")
            sqlBuld.ColumnMappings.Add("Home2TelephoneNumber", "Home2TelephoneNumber")
            sqlBuld.ColumnMappings.Add("ISDNNumber", "ISDNNumber")
            sqlBuld.ColumnMappings.Add("OtherFaxNumber", "OtherFaxNumber")
            sqlBuld.ColumnMappings.Add("OtherTelephoneNumber", "OtherTelephoneNumber")
            sqlBuld.ColumnMappings.Add("PagerNumber", "PagerNumber")
            sqlBuld.ColumnMappings.Add("PrimaryTelephoneNumber", "PrimaryTelephoneNumber")
            sqlBuld.ColumnMappings.Add("RadioTelephoneNumber", "RadioTelephoneNumber")
            sqlBuld.ColumnMappings.Add("TTYTDDTelephoneNumber", "TTYTDDTelephoneNumber")
            sqlBuld.ColumnMappings.Add("TelexNumber", "TelexNumber")
            sqlBuld.ColumnMappings.Add("AssistantName", "AssistantName")
            sqlBuld.ColumnMappings.Add("Anniversary", "Anniversary")
            sqlBuld.ColumnMappings.Add("Birthday", "Birthday")
            sqlBuld.ColumnMappings.Add("Email1Address", "Email1Address")
            sqlBuld.ColumnMappings.Add("Email2Address", "Email2Address")
            sqlBuld.ColumnMappings.Add("Email3Address", "Email3Address")
            sqlBuld.ColumnMappings.Add("WebPage", "WebPage")
            sqlBuld.ColumnMappings.Add("Profession", "Profession")
            sqlBuld.ColumnMappings.Add("Initials", "Initials")
            sqlBuld.BatchSize = 500
            sqlBuld.WriteToServer(DT)
            sqlBuld.Close()
            MyTimer.Stop()
            MsgBox("Added " & DT.Rows.Count & " In " & MyTimer.Elapsed.Seconds & " Seconds")
        Catch ex As Exception
            ' Errors are shown in a message box only and are not logged. The method still returns
            ' True once the connection-string check at the top has passed.
            MsgBox(ex.Message)
        Finally
            If Not SQLConn.State = ConnectionState.Closed Then
                SQLConn.Close()
            End If
            SQLConn.Dispose()
            DT.Dispose()

            secure.DisableOOMWarnings = False
            secure.Dispose()

            ' Each wrapper created above is released once, even when the export failed partway
            ' through.
            If Not TheApp Is Nothing Then
                Marshal.ReleaseComObject(TheApp)
            End If

            If Not TheItem Is Nothing Then
                Marshal.ReleaseComObject(TheItem)
            End If

            If Not TheFolder Is Nothing Then
                Marshal.ReleaseComObject(TheFolder)
            End If

            If Not TheOnamespace Is Nothing Then
                Marshal.ReleaseComObject(TheOnamespace)
            End If

            If Not Items Is Nothing Then
                Marshal.ReleaseComObject(Items)
            End If

            If Not Item Is Nothing Then
                Marshal.ReleaseComObject(Item)
            End If

        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns the value when IsDate accepts it and it lies within the years 1800 to 4000. Values
    ''' exactly on either bound pass. Non-dates, Nothing and values outside the range give DBNull,
    ''' and so does any exception from the late-bound comparisons.
    ''' </summary>
    Private Function FixDates(ByVal TheDate)
        'Handles incoming date values and converts to DBNull on error if to early or to late.
        FixDates = DBNull.Value
        Try
            If IsDate(TheDate) = True Then
                If TheDate < #1/1/1800# Then
                    FixDates = DBNull.Value
                    Exit Function
                End If
                If TheDate > #1/1/4000# Then
                    FixDates = DBNull.Value
                    Exit Function
                End If
                FixDates = TheDate
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Overwrites the queue file with a single "LMT,FolderID,EntryID" line, so only the most recent
    ''' write survives. The Format pattern used by the callers contains no comma, so the three
    ''' fields split cleanly. s_FolderWatcherName is joined to the file name directly and must
    ''' already end with a path separator.
    ''' </summary>
    Public Sub WriteContactLMT(ByVal LMT As String, ByVal FolderID As String, ByVal EntryId As String)

        Try
            ' Writes are skipped while ReadContactFromQue is replaying or an import is running.
            ' This stops the queue line being replaced while it is in use.
            If ReadingFromQ = True Then
                Exit Sub
            End If
            If RunningFromImport Then Exit Sub
            Dim FileName As String = s_FolderWatcherName & "ContactQue.csv"
            If My.Computer.FileSystem.FileExists(FileName) = True Then
                My.Computer.FileSystem.DeleteFile(FileName)
            End If
            Dim itsLMT As New StreamWriter(FileName, False)
            itsLMT.WriteLine(LMT & "," & FolderID & "," & EntryId)
            itsLMT.Close()
            itsLMT.Dispose()
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "WriteContactLMT", ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Replays contacts changed after the time recorded in the queue file. Each one is passed to
    ''' HandleContactJX, skipping the contact that wrote the line. ReadingFromQ stays set for the
    ''' whole replay, so those calls leave the file unchanged. Replay stops at the first False
    ''' result, and the file is deleted only when every line read belonged to another folder.
    ''' </summary>
    Public Sub ReadContactFromQue(ByRef olApp As Outlook._Application)

        Dim FileName As String = s_FolderWatcherName & "ContactQue.csv"
        If My.Computer.FileSystem.FileExists(FileName) = True Then
            Dim ContactCount As Integer = 0
            Dim ReadCount As Integer = 0
            ReadingFromQ = True
            Dim itsLMT As New StreamReader(FileName)
            Dim aNameSpace As Outlook._NameSpace = Nothing
            Dim fld As Outlook.MAPIFolder = Nothing
            Dim UPs_Contacts As Outlook.UserProperties = Nothing
            Dim Item As Outlook._ContactItem = Nothing
            Dim Items As Outlook.Items = Nothing
            Dim ItemsItem As Outlook.Items = Nothing
            Dim cnt As String = ""
            Dim count As Integer = 0
            Try
                aNameSpace = olApp.GetNamespace("MAPI")
                fld = aNameSpace.GetFolderFromID(s_ContactFolderID, Type.Missing)
                If Not s_ConnectionString = "" Then
                    Dim Line = ""
                    While Not Line Is Nothing
                        Line = itsLMT.ReadLine
                        ' The connection string is checked again on every line. If it is cleared
                        ' during the replay, the method exits, and the Finally still runs and
                        ' closes the reader.
                        If s_ConnectionString = "" Then Exit Sub
                        If Not Line Is Nothing AndAlso Line <> "" Then
                            ReadCount += 1
                            ' The line is split on commas. Its first field is converted back to a
                            ' Date from the minute-precision text WriteContactLMT wrote.
                            Dim LMT As Date = Split(Line, ",")(0)
                            Dim FolderID As String = Split(Line, ",")(1)
                            Dim EntryID As String = Split(Line, ",")(2)
                            If FolderID = s_ContactFolderID Then
                                cnt = "[LastModificationTime] > '" & Format(LMT, "M/d/yyyy h:mm tt").ToString & "'"
                                Items = fld.Items
                                ItemsItem = Items.Restrict(cnt)
                                Dim ItemCount As Integer = ItemsItem.Count
                                count = 1
                                ' Items are indexed from 1 to the count read once from the
                                ' restricted collection.
                                While count <= ItemCount
                                    Item = ItemsItem.Item(count)
                                    If Item.LastModificationTime > LMT AndAlso Not Item.EntryID = EntryID Then
                                        ' HandleContactJX releases each Item itself. A False
                                        ' result ends the whole replay here, and the queue file is
                                        ' kept because this line was counted as read but not as
                                        ' another folder's.
                                        If HandleContactJX(Item, True) = False Then
                                            Exit Sub
                                        End If
                                    End If
                                    count += 1
                                End While
                                ' Only the first line for the contact folder is replayed, and any
                                ' later lines are not read.
                                Exit While

                            Else
                                ContactCount += 1 ' needed to determine if there are both Calendar and Contact Changes
                            End If
                        End If
                    End While
                End If

            Catch ex As Exception
                MyDebug.HandleLogMsg("ERROR", "ReadContactFromQue", ex.Message)
                MyDebug.HandleError(ex, "Read Contact From Que")
            Finally
                itsLMT.Close()
                itsLMT.Dispose()
                ReadingFromQ = False
                ' Example: one line for another folder gives ReadCount 1 and ContactCount 1, so
                ' the file is deleted. One line for the contact folder gives 1 and 0, so it stays.
                If ReadCount = ContactCount And ReadCount > 0 Then
                    'Delete the file because its empty in the Contacts
                    Kill(FileName)
                End If
                ' Each wrapper that is still assigned is released until its count reaches zero.
                ' Item holds only the last contact assigned in the loop.
                If Not Items Is Nothing Then
                    Do While Marshal.ReleaseComObject _
                        (Items) > 0
                        Marshal.ReleaseComObject _
                        (Items)
                    Loop
                End If

                If Not ItemsItem Is Nothing Then
                    Do While Marshal.ReleaseComObject _
                        (ItemsItem) > 0
                        Marshal.ReleaseComObject _
                        (ItemsItem)
                    Loop
                End If

                If Not Item Is Nothing Then
                    Do While Marshal.ReleaseComObject _
                        (Item) > 0
                        Marshal.ReleaseComObject _
                        (Item)
                    Loop
                End If

                If Not fld Is Nothing Then
                    Do While Marshal.ReleaseComObject _
                        (fld) > 0
                        Marshal.ReleaseComObject _
                        (fld)
                    Loop
                End If

                If Not UPs_Contacts Is Nothing Then
                    Do While Marshal.ReleaseComObject _
                        (UPs_Contacts) > 0
                        Marshal.ReleaseComObject _
                        (UPs_Contacts)
                    Loop
                End If

                ' The namespace is released once, after the folder and item wrappers obtained
                ' through it have been released.
                Marshal.ReleaseComObject _
                    (aNameSpace)
            End Try
        End If
    End Sub

End Class
