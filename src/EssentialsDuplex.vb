' Receives data pushed from a WCF duplex service and writes it into local SQL Server Compact
' tables, then signals the Add-in Express module with window-message codes. The service calls
' UpdateData with a CallBackModels payload. Email-address rows are replaced one at a time. Contact
' rows take one of two paths: batches under 100 are deleted and inserted row by row through
' SQLCompact, and larger batches empty the whole contacts table and reload it with a transactional
' bulk copy. FixNulls and FixNullsBulk prepare each field for its path.
Imports System.Runtime.Serialization
Imports ErikEJ.SqlCe
Imports System.Data.SqlServerCe
Imports System.ServiceModel
Imports AddinExpress.MSO
Imports System.Runtime.InteropServices
''' <summary>
''' Because UseSynchronizationContext is False, WCF runs UpdateData on a worker thread rather than
''' the thread that opened the channel. Reentrant concurrency lets the callback make outgoing calls
''' while a callback is in progress. The class implements both the callback contract (UpdateData)
''' and the service contract, whose members here have empty bodies.
''' </summary>
<CallbackBehavior(ConcurrencyMode:=ConcurrencyMode.Reentrant, UseSynchronizationContext:=False)>
Public Class EssentialsDuplex
    Implements SRDuplex.IOutlookAddinDataNotification
    Implements SRDuplex.IOutlookAddinDataNotificationCallback

#Region "Constants"

    Private Const WM_USER As Integer = &H400
    ''' <summary>
    ''' Message code taken from ConstantsIPC and sent after contact rows have been written, so the
    ''' add-in module can react to the refreshed table.
    ''' </summary>
    Private Const WM_MYMESSAGES17 As Integer = ConstantsIPC.WmSendSyncUpdates
    Private Const WM_MYMESSAGES22 As Integer = ConstantsIPC.WmSendInitDuplexSyncProxy
    ''' <summary>
    ''' Message code taken from ConstantsIPC and sent when a contact batch holds exactly 50 rows,
    ''' asking the add-in module to request the next batch.
    ''' </summary>
    Private Const WM_MYMESSAGES28 As Integer = ConstantsIPC.WmSendCheckDuplexSyncProxy

#End Region

#Region "BMS Notification "

    ''' <summary>
    ''' Entry point the duplex service calls with a batch of models. Email addresses are handled
    ''' first, then contacts; only the contact path sets blnDataUpdated, so a payload with only
    ''' email addresses sends no message. Work already written stays written if a later step throws,
    ''' because only the bulk path runs inside a transaction.
    ''' </summary>
    Public Sub UpdateData(models As SRDuplex.CallBackModels) Implements SRDuplex.IOutlookAddinDataNotificationCallback.UpdateData
        ' Every exception in the body is caught below and logged, so the callback always returns
        ' normally to the service.
        Try

            ' The setting is compared after ToLower, so "True", "TRUE" and "true" all turn on the
            ' payload dump.
            If AddinModule.s_Debug.ToLower = "true" Then

                ' Plain concatenation is used, so s_FolderWatcherName must already end with a path
                ' separator for the file to land inside that folder.
                Dim strfilepath As String = AddinModule.s_FolderWatcherName + "modeldata.txt"
                If My.Computer.FileSystem.FileExists(strfilepath) Then
                    My.Computer.FileSystem.DeleteFile(strfilepath)
                End If

                ' Writes the whole payload as DataContract XML so the exact data received can be
                ' inspected later.
                Dim fs1 As New System.IO.FileStream(strfilepath, System.IO.FileMode.Create)
                Dim x1 As New DataContractSerializer(GetType(SRDuplex.CallBackModels))
                x1.WriteObject(fs1, models)
                fs1.Close()
            End If

            ' Becomes True only after at least one contact row has been written, and gates the
            ' sync-updates message further down.
            Dim blnDataUpdated As Boolean = False
            ' One SQLCompact and one EssentialsDataProvider serve the whole call; the provider
            ' only supplies fresh parameter collections.
            Dim ce As New SQLCompact
            Dim edp As New EssentialsDataProvider

            'These are done one row at a time
            If models.EmailAddresses IsNot Nothing Then
                ' Each email model is deleted and reinserted on its own, so a row already stored
                ' with the same EmailAddressID is replaced rather than duplicated.
                For Each model As SRDuplex.OutlookDataNotificationModel In models.EmailAddresses
                    ' A new collection is taken per model so parameters from the previous row do
                    ' not pile up under the same names.
                    Dim emailParams As System.Data.SqlClient.SqlParameterCollection = edp.GetSqlParameterCollection
                    With emailParams

                        ' Only @EmailAddressID is in the collection when the delete runs; the
                        ' remaining parameters are added afterwards and the insert reuses this
                        ' one.
                        .AddWithValue("@EmailAddressID", model.EmailAddressID)
                        Dim s1 As String = "Delete tblEmailAddressLookup Where EmailAddressID=@EmailAddressID"
                        ' Runs before the insert so that, for example, an incoming EmailAddressID
                        ' 7 first removes any stored row 7 and then writes the new values, acting
                        ' as an upsert.
                        ce.ExecuteSQL(s1, emailParams)

                        ' The column list and the Values list must stay in the same order, and
                        ' each @name needs a matching AddWithValue before the insert runs.
                        s1 = "Insert Into tblEmailAddressLookup(EmailAddressID, ClientGuidID, ClientID, EmailAddress, ClientName, IsDeleted, TableTS)"
                        s1 &= " Values(@EmailAddressID, @ClientGuidID, @ClientID, @EmailAddress, @ClientName, @IsDeleted, @TableTS)"

                        ' Email values are passed as received, without FixNulls, so a Nothing
                        ' field goes to AddWithValue unchanged.
                        .AddWithValue("@ClientGuidID", model.ClientGuidID)
                        .AddWithValue("@ClientID", model.ClientID)
                        .AddWithValue("@EmailAddress", model.EmailAddress)
                        .AddWithValue("@ClientName", model.ClientName)
                        .AddWithValue("@IsDeleted", model.IsDeleted)
                        .AddWithValue("@TableTS", model.TableTS)
                        ' Executes with all seven parameters, including @EmailAddressID added
                        ' before the delete.
                        ce.ExecuteSQL(s1, emailParams)
                        'DEBUG CODE 

                        Dim ds1 As DataSet = ce.GetDataSet("Select * from tblEmailAddressLookup", Nothing)
                        If ds1.Tables.Count > 0 Then
                            If ds1.Tables(0).Rows.Count > 0 Then
                                Beep()
                            End If
                        End If


                    End With


                Next
            End If

            ' A Nothing ContactSync skips all contact work and both messages; an empty array goes
            ' down the row-by-row path, writes nothing, and sends no message because 0 is neither
            ' a write nor 50.
            If models.ContactSync IsNot Nothing Then

                ' Batches of 0 to 99 rows are upserted by ClientID and leave other stored contacts
                ' untouched; 100 or more rows replace the whole table. For example, 50 incoming
                ' rows update only those 50 ClientIDs, while 150 rows leave exactly those 150 in
                ' the table.
                If models.ContactSync.Length < 100 Then
                    ' The insert text is built once, before the loop, and reused for every contact
                    ' in the batch.
                    Dim strInsert As String = "Insert Into tblOutlookContactsSync(ClientID,"
                    strInsert += " restricted,"
                    strInsert += " FolderStoreID,"
                    strInsert += " EmpID,"
                    strInsert += " CustomerID,"
                    strInsert += " LastModificationTime,"
                    strInsert += " SelectedMailingAddress,"
                    strInsert += " Title,"
                    strInsert += " FirstName,"
                    strInsert += " MiddleName,"
                    strInsert += " LastName,"
                    strInsert += " Nickname,"
                    strInsert += " Spouse,"
                    strInsert += " CompanyName,"
                    strInsert += " JobTitle,"
                    strInsert += " BusinessAddressStreet,"
                    strInsert += " BusinessAddressPostOfficeBox,"
                    strInsert += " BusinessAddressCity,"
                    strInsert += " BusinessAddressState,"
                    strInsert += " BusinessAddressPostalCode,"
                    strInsert += " BusinessAddressCountry,"
                    strInsert += " HomeAddressStreet,"
                    strInsert += " HomeAddressPostOfficeBox,"
                    strInsert += " HomeAddressCity,"
                    strInsert += " HomeAddressState,"
                    strInsert += " HomeAddressPostalCode,"
                    strInsert += " HomeAddressCountry,"
                    strInsert += " OtherAddressStreet,"
                    strInsert += " OtherAddressPostOfficeBox,"
                    strInsert += " OtherAddressCity,"
                    strInsert += " OtherAddressState,"
                    strInsert += " OtherAddressPostalCode,"
                    strInsert += " OtherAddressCountry,"

                    strInsert += " AssistantTelephoneNumber,"
                    strInsert += " BusinessFaxNumber,"
                    strInsert += " BusinessTelephoneNumber,"
                    strInsert += " Business2TelephoneNumber,"
                    strInsert += " CallbackTelephoneNumber,"
                    strInsert += " CarTelephoneNumber,"
                    strInsert += " MobileTelephoneNumber,"
                    strInsert += " CompanyMainTelephoneNumber,"
                    strInsert += " HomeFaxNumber,"
                    strInsert += " HomeTelephoneNumber,"
                    strInsert += " Home2TelephoneNumber,"

                    strInsert += " ISDNNumber,"
                    strInsert += " OtherFaxNumber,"
                    strInsert += " OtherTelephoneNumber,"
                    strInsert += " PagerNumber,"
                    strInsert += " PrimaryTelephoneNumber,"
                    strInsert += " RadioTelephoneNumber,"
                    strInsert += " TTYTDDTelephoneNumber,"
                    strInsert += " TelexNumber,"

                    strInsert += " AssistantName,"
                    strInsert += " Email1Address,"
                    strInsert += " Email2Address,"
                    strInsert += " Email3Address,"
                    strInsert += " WebPage,"
                    strInsert += " Profession,"
                    strInsert += " Initials,"
                    strInsert += " Anniversary,"
                    strInsert += " Birthday,"
                    strInsert += " Mode,"
                    strInsert += " Categories,"

                    ' SyncCommand, TableTS and JxOwner close the column list; each column here
                    ' needs a placeholder in the same position in the Values list below.
                    strInsert += " SyncCommand, TableTS, JxOwner)"
                    strInsert += " Values(@ClientID,"
                    strInsert += "@restricted,"
                    strInsert += " @FolderStoreID,"
                    strInsert += " @EmpID,"
                    strInsert += " @CustomerID,"
                    strInsert += " @LastModificationTime,"
                    strInsert += " @SelectedMailingAddress,"
                    strInsert += " @Title,"
                    strInsert += " @FirstName,"
                    strInsert += " @MiddleName,"
                    strInsert += " @LastName,"
                    strInsert += " @Nickname,"
                    strInsert += " @Spouse,"
                    strInsert += " @CompanyName,"
                    strInsert += " @JobTitle,"
                    strInsert += " @BusinessAddressStreet,"
                    strInsert += " @BusinessAddressPostOfficeBox,"
                    strInsert += " @BusinessAddressCity,"
                    strInsert += " @BusinessAddressState,"
                    strInsert += " @BusinessAddressPostalCode,"
                    strInsert += " @BusinessAddressCountry,"
                    strInsert += " @HomeAddressStreet,"
                    strInsert += " @HomeAddressPostOfficeBox,"
                    strInsert += " @HomeAddressCity,"
                    strInsert += " @HomeAddressState,"
                    strInsert += " @HomeAddressPostalCode,"
                    strInsert += " @HomeAddressCountry,"
                    strInsert += " @OtherAddressStreet,"
                    strInsert += " @OtherAddressPostOfficeBox,"
                    strInsert += " @OtherAddressCity,"
                    strInsert += " @OtherAddressState,"
                    strInsert += " @OtherAddressPostalCode,"
                    strInsert += " @OtherAddressCountry,"

                    strInsert += " @AssistantTelephoneNumber,"
                    strInsert += " @BusinessFaxNumber,"
                    strInsert += " @BusinessTelephoneNumber,"
                    strInsert += " @Business2TelephoneNumber,"
                    strInsert += " @CallbackTelephoneNumber,"
                    strInsert += " @CarTelephoneNumber,"
                    strInsert += " @MobileTelephoneNumber,"
                    strInsert += " @CompanyMainTelephoneNumber,"
                    strInsert += " @HomeFaxNumber,"
                    strInsert += " @HomeTelephoneNumber,"
                    strInsert += " @Home2TelephoneNumber,"

                    strInsert += " @ISDNNumber,"
                    strInsert += " @OtherFaxNumber,"
                    strInsert += " @OtherTelephoneNumber,"
                    strInsert += " @PagerNumber,"
                    strInsert += " @PrimaryTelephoneNumber,"
                    strInsert += " @RadioTelephoneNumber,"
                    strInsert += " @TTYTDDTelephoneNumber,"
                    strInsert += " @TelexNumber,"

                    strInsert += " @AssistantName,"
                    strInsert += " @Email1Address,"
                    strInsert += " @Email2Address,"
                    strInsert += " @Email3Address,"
                    strInsert += " @WebPage,"
                    strInsert += " @Profession,"
                    strInsert += " @Initials,"
                    strInsert += " @Anniversary,"
                    strInsert += " @Birthday,"
                    strInsert += " @Mode,"
                    strInsert += " @Categories,"

                    ' Placeholder count and order match the column list above; adding a column
                    ' means adding it to both lists and adding one AddWithValue in the loop.
                    strInsert += " @SyncCommand, @TableTS, @JxOwner)"

                    ' Each contact gets its own parameter collection, delete and insert, so one
                    ' failing row aborts the rest of the batch through the outer Catch while
                    ' earlier rows stay written.
                    For Each model As SRDuplex.OutlookDataSyncModel In models.ContactSync
                        Dim contactParams As System.Data.SqlClient.SqlParameterCollection = edp.GetSqlParameterCollection
                        With contactParams
                            ' ClientID is added first because the delete on the next statements
                            ' filters on it; "int" values pass through FixNulls unchanged.
                            .AddWithValue("@ClientID", FixNulls(model.ClientID, "int"))

                            Dim strEntry As String = "Delete tblOutlookContactsSync Where ClientID=@ClientID"

                            ' Deletes any stored row with the same ClientID so the insert below
                            ' replaces it instead of adding a second copy.
                            ce.ExecuteSQL(strEntry, contactParams)

                            ' "string" fields go through FixNulls, which turns Nothing into an
                            ' empty string, so blank Outlook fields are stored as empty text
                            ' rather than NULL.
                            .AddWithValue("@restricted", FixNulls(model.restricted, "string"))

                            .AddWithValue("@FolderStoreID", FixNulls(model.FolderStoreID, "string"))
                            .AddWithValue("@EmpID", FixNulls(model.EmpID, "int"))
                            .AddWithValue("@CustomerID", FixNulls(model.CustomerID, "string"))
                            ' "date" fields outside the FixNulls bounds become DBNull.Value; for
                            ' example a DateTime.MinValue, year 1, sent for an unset time is
                            ' stored as NULL.
                            .AddWithValue("@LastModificationTime", FixNulls(model.LastModificationTime, "date"))
                            .AddWithValue("@SelectedMailingAddress", FixNulls(model.SelectedMailingAddress, "string"))
                            .AddWithValue("@Title", FixNulls(model.Title, "string"))
                            .AddWithValue("@FirstName", FixNulls(model.FirstName, "string"))
                            .AddWithValue("@MiddleName", FixNulls(model.MiddleName, "string"))
                            .AddWithValue("@LastName", FixNulls(model.LastName, "string"))
                            .AddWithValue("@Nickname", FixNulls(model.Nickname, "string"))
                            .AddWithValue("@Spouse", FixNulls(model.Spouse, "string"))
                            .AddWithValue("@CompanyName", FixNulls(model.CompanyName, "string"))
                            .AddWithValue("@JobTitle", FixNulls(model.JobTitle, "string"))

                            .AddWithValue("@BusinessAddressStreet", FixNulls(model.BusinessAddressStreet, "string"))
                            .AddWithValue("@BusinessAddressPostOfficeBox", FixNulls(model.BusinessAddressPostOfficeBox, "string"))
                            .AddWithValue("@BusinessAddressCity", FixNulls(model.BusinessAddressCity, "string"))
                            .AddWithValue("@BusinessAddressState", FixNulls(model.BusinessAddressState, "string"))
                            .AddWithValue("@BusinessAddressPostalCode", FixNulls(model.BusinessAddressPostalCode, "string"))
                            .AddWithValue("@BusinessAddressCountry", FixNulls(model.BusinessAddressCountry, "string"))

                            .AddWithValue("@HomeAddressStreet", FixNulls(model.HomeAddressStreet, "string"))
                            .AddWithValue("@HomeAddressPostOfficeBox", FixNulls(model.HomeAddressPostOfficeBox, "string"))
                            .AddWithValue("@HomeAddressCity", FixNulls(model.HomeAddressCity, "string"))
                            .AddWithValue("@HomeAddressState", FixNulls(model.HomeAddressState, "string"))
                            .AddWithValue("@HomeAddressPostalCode", FixNulls(model.HomeAddressPostalCode, "string"))
                            .AddWithValue("@HomeAddressCountry", FixNulls(model.HomeAddressCountry, "string"))

                            .AddWithValue("@OtherAddressStreet", FixNulls(model.OtherAddressStreet, "string"))
                            .AddWithValue("@OtherAddressPostOfficeBox", FixNulls(model.OtherAddressPostOfficeBox, "string"))
                            .AddWithValue("@OtherAddressCity", FixNulls(model.OtherAddressCity, "string"))
                            .AddWithValue("@OtherAddressState", FixNulls(model.OtherAddressState, "string"))
                            .AddWithValue("@OtherAddressPostalCode", FixNulls(model.OtherAddressPostalCode, "string"))
                            .AddWithValue("@OtherAddressCountry", FixNulls(model.OtherAddressCountry, "string"))

                            .AddWithValue("@AssistantTelephoneNumber", FixNulls(model.AssistantTelephoneNumber, "string"))
                            .AddWithValue("@BusinessFaxNumber", FixNulls(model.BusinessFaxNumber, "string"))
                            .AddWithValue("@BusinessTelephoneNumber", FixNulls(model.BusinessTelephoneNumber, "string"))
                            .AddWithValue("@Business2TelephoneNumber", FixNulls(model.Business2TelephoneNumber, "string"))
                            .AddWithValue("@CallbackTelephoneNumber", FixNulls(model.CallbackTelephoneNumber, "string"))
                            .AddWithValue("@CarTelephoneNumber", FixNulls(model.CarTelephoneNumber, "string"))
                            .AddWithValue("@MobileTelephoneNumber", FixNulls(model.MobileTelephoneNumber, "string"))
                            .AddWithValue("@CompanyMainTelephoneNumber", FixNulls(model.CompanyMainTelephoneNumber, "string"))
                            .AddWithValue("@HomeFaxNumber", FixNulls(model.HomeFaxNumber, "string"))
                            .AddWithValue("@HomeTelephoneNumber", FixNulls(model.HomeTelephoneNumber, "string"))
                            .AddWithValue("@Home2TelephoneNumber", FixNulls(model.Home2TelephoneNumber, "string"))

                            .AddWithValue("@ISDNNumber", FixNulls(model.ISDNNumber, "string"))
                            .AddWithValue("@OtherFaxNumber", FixNulls(model.OtherFaxNumber, "string"))
                            .AddWithValue("@OtherTelephoneNumber", FixNulls(model.OtherTelephoneNumber, "string"))
                            .AddWithValue("@PagerNumber", FixNulls(model.PagerNumber, "string"))
                            .AddWithValue("@PrimaryTelephoneNumber", FixNulls(model.PrimaryTelephoneNumber, "string"))
                            .AddWithValue("@RadioTelephoneNumber", FixNulls(model.RadioTelephoneNumber, "string"))
                            .AddWithValue("@TTYTDDTelephoneNumber", FixNulls(model.TTYTDDTelephoneNumber, "string"))
                            .AddWithValue("@TelexNumber", FixNulls(model.TelexNumber, "string"))

                            .AddWithValue("@AssistantName", FixNulls(model.AssistantName, "string"))
                            .AddWithValue("@Email1Address", FixNulls(model.Email1Address, "string"))
                            .AddWithValue("@Email2Address", FixNulls(model.Email2Address, "string"))
                            .AddWithValue("@Email3Address", FixNulls(model.Email3Address, "string"))
                            .AddWithValue("@WebPage", FixNulls(model.WebPage, "string"))
                            .AddWithValue("@Profession", FixNulls(model.Profession, "string"))
                            .AddWithValue("@Initials", FixNulls(model.Initials, "string"))
                            .AddWithValue("@Anniversary", FixNulls(model.Anniversary, "date"))
                            .AddWithValue("@Birthday", FixNulls(model.Birthday, "date"))
                            .AddWithValue("@Mode", FixNulls(model.Mode, "string"))
                            .AddWithValue("@Categories", FixNulls(model.Categories, "string"))
                            .AddWithValue("@SyncCommand", FixNulls(model.SyncCommand, "string"))
                            ' TableTS and JxOwner use the "int" tag and are therefore stored
                            ' exactly as received.
                            .AddWithValue("@TableTS", FixNulls(model.TableTS, "int"))
                            .AddWithValue("@JxOwner", FixNulls(model.JxOwner, "int"))

                            ' Runs with every parameter now in the collection, including @ClientID
                            ' from before the delete.
                            ce.ExecuteSQL(strInsert, contactParams)
                            ' Set after each successful insert, so one written contact is enough
                            ' to trigger the sync-updates message.
                            blnDataUpdated = True
                        End With

                    Next
                Else

                    ' In the bulk path each incoming model is copied field by field into a POCO,
                    ' and the list is handed to SqlCeBulkCopy in one call.
                    Dim colContactSync As New List(Of POCO)
                    For Each model As SRDuplex.OutlookDataSyncModel In models.ContactSync
                        ' A new POCO per model, so no values carry over from the previous contact.
                        Dim contact As New POCO

                        ' FixNullsBulk passes ints and strings through unchanged, so a Nothing
                        ' string stays Nothing here, unlike the empty string FixNulls gives in the
                        ' row path.
                        contact.ClientID = FixNullsBulk(model.ClientID, "int")
                        contact.restricted = FixNullsBulk(model.restricted, "string")

                        contact.FolderStoreID = FixNullsBulk(model.FolderStoreID, "string")
                        contact.EmpID = FixNullsBulk(model.EmpID, "int")
                        contact.CustomerID = FixNullsBulk(model.CustomerID, "string")
                        ' Dates outside the FixNullsBulk bounds become Nothing on the POCO instead
                        ' of DBNull.Value.
                        contact.LastModificationTime = FixNullsBulk(model.LastModificationTime, "date")
                        contact.SelectedMailingAddress = FixNullsBulk(model.SelectedMailingAddress, "string")
                        contact.Title = FixNullsBulk(model.Title, "string")
                        contact.FirstName = FixNullsBulk(model.FirstName, "string")
                        contact.MiddleName = FixNullsBulk(model.MiddleName, "string")
                        contact.LastName = FixNullsBulk(model.LastName, "string")
                        contact.Nickname = FixNullsBulk(model.Nickname, "string")
                        contact.Spouse = FixNullsBulk(model.Spouse, "string")
                        contact.CompanyName = FixNullsBulk(model.CompanyName, "string")
                        contact.JobTitle = FixNullsBulk(model.JobTitle, "string")

                        contact.BusinessAddressStreet = FixNullsBulk(model.BusinessAddressStreet, "string")
                        contact.BusinessAddressPostOfficeBox = FixNullsBulk(model.BusinessAddressPostOfficeBox, "string")
                        contact.BusinessAddressCity = FixNullsBulk(model.BusinessAddressCity, "string")
                        contact.BusinessAddressState = FixNullsBulk(model.BusinessAddressState, "string")
                        contact.BusinessAddressPostalCode = FixNullsBulk(model.BusinessAddressPostalCode, "string")
                        contact.BusinessAddressCountry = FixNullsBulk(model.BusinessAddressCountry, "string")

                        contact.HomeAddressStreet = FixNullsBulk(model.HomeAddressStreet, "string")
                        contact.HomeAddressPostOfficeBox = FixNullsBulk(model.HomeAddressPostOfficeBox, "string")
                        contact.HomeAddressCity = FixNullsBulk(model.HomeAddressCity, "string")
                        contact.HomeAddressState = FixNullsBulk(model.HomeAddressState, "string")
                        contact.HomeAddressPostalCode = FixNullsBulk(model.HomeAddressPostalCode, "string")
                        contact.HomeAddressCountry = FixNullsBulk(model.HomeAddressCountry, "string")

                        contact.OtherAddressStreet = FixNullsBulk(model.OtherAddressStreet, "string")
                        contact.OtherAddressPostOfficeBox = FixNullsBulk(model.OtherAddressPostOfficeBox, "string")
                        contact.OtherAddressCity = FixNullsBulk(model.OtherAddressCity, "string")
                        contact.OtherAddressState = FixNullsBulk(model.OtherAddressState, "string")
                        contact.OtherAddressPostalCode = FixNullsBulk(model.OtherAddressPostalCode, "string")
                        contact.OtherAddressCountry = FixNullsBulk(model.OtherAddressCountry, "string")

                        contact.AssistantTelephoneNumber = FixNullsBulk(model.AssistantTelephoneNumber, "string")
                        contact.BusinessFaxNumber = FixNullsBulk(model.BusinessFaxNumber, "string")
                        contact.BusinessTelephoneNumber = FixNullsBulk(model.BusinessTelephoneNumber, "string")
                        contact.Business2TelephoneNumber = FixNullsBulk(model.Business2TelephoneNumber, "string")
                        contact.CallbackTelephoneNumber = FixNullsBulk(model.CallbackTelephoneNumber, "string")
                        contact.CarTelephoneNumber = FixNullsBulk(model.CarTelephoneNumber, "string")
                        contact.MobileTelephoneNumber = FixNullsBulk(model.MobileTelephoneNumber, "string")
                        contact.CompanyMainTelephoneNumber = FixNullsBulk(model.CompanyMainTelephoneNumber, "string")
                        contact.HomeFaxNumber = FixNullsBulk(model.HomeFaxNumber, "string")
                        contact.HomeTelephoneNumber = FixNullsBulk(model.HomeTelephoneNumber, "string")
                        contact.Home2TelephoneNumber = FixNullsBulk(model.Home2TelephoneNumber, "string")

                        contact.ISDNNumber = FixNullsBulk(model.ISDNNumber, "string")
                        contact.OtherFaxNumber = FixNullsBulk(model.OtherFaxNumber, "string")
                        contact.OtherTelephoneNumber = FixNullsBulk(model.OtherTelephoneNumber, "string")
                        contact.PagerNumber = FixNullsBulk(model.PagerNumber, "string")
                        contact.PrimaryTelephoneNumber = FixNullsBulk(model.PrimaryTelephoneNumber, "string")
                        contact.RadioTelephoneNumber = FixNullsBulk(model.RadioTelephoneNumber, "string")
                        contact.TTYTDDTelephoneNumber = FixNullsBulk(model.TTYTDDTelephoneNumber, "string")
                        contact.TelexNumber = FixNullsBulk(model.TelexNumber, "string")

                        contact.AssistantName = FixNullsBulk(model.AssistantName, "string")
                        contact.Email1Address = FixNullsBulk(model.Email1Address, "string")
                        contact.Email2Address = FixNullsBulk(model.Email2Address, "string")
                        contact.Email3Address = FixNullsBulk(model.Email3Address, "string")
                        contact.WebPage = FixNullsBulk(model.WebPage, "string")
                        contact.Profession = FixNullsBulk(model.Profession, "string")
                        contact.Initials = FixNullsBulk(model.Initials, "string")

                        ' Anniversary and Birthday follow the same date bounds as
                        ' LastModificationTime.
                        contact.Anniversary = FixNullsBulk(model.Anniversary, "date")
                        contact.Birthday = FixNullsBulk(model.Birthday, "date")

                        contact.Mode = FixNullsBulk(model.Mode, "string")
                        contact.Categories = FixNullsBulk(model.Categories, "string")

                        ' SyncCommand is copied as received; only date fields are altered by
                        ' FixNullsBulk.
                        contact.SyncCommand = FixNullsBulk(model.SyncCommand, "string")
                        contact.TableTS = FixNullsBulk(model.TableTS, "int")
                        contact.JxOwner = FixNullsBulk(model.JxOwner, "int")


                        ' The whole batch is held in memory before the table is touched, so a
                        ' failure while building the list leaves the stored contacts as they were.
                        colContactSync.Add(contact)

                    Next

                    'Clear the contact Sync table
                    Dim s1 As String = "Delete tblOutlookContactsSync"
                    ' The table is emptied and reloaded in one transaction. If WriteToServer throws,
                    ' the delete is rolled back and the previous contacts stay in place.
                    Dim sbco As New SqlCeBulkCopyOptions
                    ' Uses the bulk-copy library's default options for the copy below.
                    sbco = SqlCeBulkCopyOptions.Default
                    ' The delete and the bulk copy share one connection opened from the connection
                    ' string. They do not use the SQLCompact instance.
                    Using conn As New SqlCeConnection(ce.ConnectionString)
                        ' The connection is opened here and closed when the outer Using ends,
                        ' whether or not the copy succeeds.
                        conn.Open()
                        ' Created before any write so the delete and the bulk copy belong to the
                        ' same transaction.
                        Using tran As SqlCeTransaction = conn.BeginTransaction()
                            Using cmd As New SqlCeCommand(s1, conn, tran)
                                ' Removes every stored contact, not only those with ClientIDs in
                                ' this batch.
                                cmd.ExecuteNonQuery()
                            End Using

                            ' Passing tran enlists the copy in the same transaction as the delete,
                            ' so it runs after the delete on the same connection.
                            Using bc As New SqlCeBulkCopy(conn, sbco, tran)

                                ' Set the destination table name.
                                bc.DestinationTableName = "tblOutlookContactsSync"
                                ' write the data
                                bc.WriteToServer(colContactSync)
                            End Using
                            ' Commit is reached only when both the delete and WriteToServer
                            ' finished; leaving the Using without it discards both.
                            tran.Commit()
                        End Using
                    End Using

                    ' Set only after the commit, so a failed bulk load sends no sync-updates
                    ' message.
                    blnDataUpdated = True
                End If
                ' Checked once after whichever contact path ran, so the message goes out at most
                ' once per call.
                If blnDataUpdated = True Then
                    ' Both message parameters are zero; the message code alone tells the add-in
                    ' module what to do.
                    ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES17, IntPtr.Zero, IntPtr.Zero)
                End If

                'Do another upload if the result is 50 records.
                If models.ContactSync.Length = 50 Then
                    ' Triggers only on an exact count: 50 rows sends this code, while 49 or 51
                    ' rows do not.
                    ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES28, IntPtr.Zero, IntPtr.Zero)
                End If

            End If


        Catch ex As Exception
            ' The error is logged and not rethrown, so the service sees a normal return even when
            ' nothing was stored.
            AddinModule.MyDebug.HandleLogMsg("Error", "UpdateData", ex.Message)
        End Try
    End Sub

#End Region

#Region "Funcitons"
    ''' <summary>
    ''' Prepares a value for a row-by-row SQL parameter according to a type tag: "string", "date",
    ''' or anything else.
    ''' </summary>
    Private Function FixNulls(ByVal TheValue As Object, ByVal TheType As String) As Object
        ' Tags are compared case-sensitively, so "String" would fall through to the unchanged
        ' branch.
        If TheType = "string" Then
            If TheValue Is Nothing Then
                FixNulls = String.Empty
            Else
                FixNulls = TheValue
            End If
        ElseIf TheType = "date" Then
            ' IsDate accepts Date values and strings that convert to a date, so both kinds reach
            ' the range check below.
            If IsDate(TheValue) = True Then
                ' The comparison is done late-bound on Object; values below the lower bound, such
                ' as DateTime.MinValue, are stored as NULL.
                If TheValue < #1/1/1800# Then
                    FixNulls = DBNull.Value
                ElseIf TheValue > #1/1/4000# Then
                    FixNulls = DBNull.Value
                Else
                    FixNulls = TheValue
                End If
            End If
        Else
            ' Covers "int" and any other tag: the value passes through untouched, Nothing
            ' included.
            FixNulls = TheValue
        End If
    End Function

    ''' <summary>
    ''' Bulk-path counterpart of FixNulls: only dates are changed, and out-of-range dates become
    ''' Nothing rather than DBNull.Value so they can be assigned to POCO properties.
    ''' </summary>
    Private Function FixNullsBulk(ByVal TheValue As Object, ByVal TheType As String) As Object
        'This is used to insert large numbers of files into the database
        If TheType = "date" AndAlso IsDate(TheValue) = True Then
            ' With DateTime.MinValue, year 1, this branch is taken and the POCO date is left as
            ' Nothing.
            If TheValue < #1/1/1800# Then
                FixNullsBulk = Nothing
            ElseIf TheValue > #1/1/4000# Then
                FixNullsBulk = Nothing
            Else
                FixNullsBulk = TheValue
            End If
        Else
            ' Strings, ints and non-date values are returned as they are, so a Nothing string
            ' stays Nothing in the bulk path.
            FixNullsBulk = TheValue
        End If
    End Function

#End Region

#Region "blank Methods"

    'The Following methods are not being used and may not be unless we need to push data to the server.

    Public Sub Unsubscribe(OfficeID As Guid, UserID As Guid) Implements SRDuplex.IOutlookAddinDataNotification.Unsubscribe

    End Sub

    ''' <summary>
    ''' Member of the IOutlookAddinDataNotification contract the class implements; its body is
    ''' empty, so a call returns at once without touching the local tables or sending any message.
    ''' </summary>
    Public Sub Subscribe(OfficeID As Guid, UserID As Guid, AutoSync As Boolean, LastSyncTS As Integer, LastEmailSyncTS As Integer, PrepForExport As Boolean) Implements SRDuplex.IOutlookAddinDataNotification.Subscribe

    End Sub

    ''' <summary>
    ''' Like Subscribe, this contract member has an empty body; the parameters are accepted and
    ''' ignored.
    ''' </summary>
    Public Sub SubscriberCallForUpdates(OfficeID As Guid, UserID As Guid, AutoSync As Boolean, LastSyncTS As Integer, LastEmailSyncTS As Integer, PrepForExport As Boolean) Implements SRDuplex.IOutlookAddinDataNotification.SubscriberCallForUpdates

    End Sub

#End Region
End Class
