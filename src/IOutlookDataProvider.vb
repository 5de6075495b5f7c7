' Declares the contract that a data source for the Outlook add-in implements, plus the
' DataProviderStatus values it reports through Status. Most operations take their inputs as a
' SqlParameter or SqlParameterCollection and answer with a DataSet, a scalar or nothing. They
' cover client search, filing emails to actions, email export and routing rules, attachments,
' calendar import and export, and SMTP address lookup. Status, IsAuthorized and
' IsEmailCaptureEnabled expose the provider's state, and Senderemailaddress is the only writable
' property.
Imports System.Data.SqlClient

''' <summary>
''' Members take the implicit values 0 to 3 in declaration order (Ready = 0, Initializing = 3), so
''' inserting or reordering members changes the number that any stored or compared value maps to.
''' </summary>
Public Enum DataProviderStatus
    Ready
    AuthError
    Waiting
    Initializing
End Enum
Public Interface IOutlookDataProvider
    'Global
    Function SeachForClient(parameterCollection As SqlParameterCollection) As DataSet
    ''' <summary>
    ''' Takes a single SqlParameter rather than a collection; ID lookups such as ManageEmail_Load
    ''' and ManageEmail_RemoveFromAction use the same single-parameter form.
    ''' </summary>
    Function ActionExists(ActionIDParameter As SqlParameter) As Boolean
    Function ViewItemInHost(PathOrURL As String, OpeningArgs As String) As Boolean
    Function TestDBConnection(ShowMsg As Boolean) As Boolean
    Function GetCalendarFolderPath(parameterCollection As SqlParameterCollection) As String
    Function AddinVersionCheck(parameterCollection As SqlParameterCollection) As DataSet

#Region "Recover Cache - Missed Emails"
    Function HandleMissedEmails() As DataSet
    Sub MissedEmailsCleanup(ids As List(Of String))

#End Region

#Region "Contacts"
    Sub Contacts_BuildFoldersProgress(parameterCollection As SqlParameterCollection)
    Sub Contacts_BuildfoldersComplete(parameterCollection As SqlParameterCollection)
    Sub Contacts_RunImportDelete(parameterCollection As SqlParameterCollection)
#End Region


    'Email Ribbon
    Function ManageEmail_Load(ActionIDParameter As SqlParameter) As DataSet
    Function ManageEmail_Load_NoData(ActionIDParameter As SqlParameter) As DataSet
    ''' <summary>
    ''' Returns the new action's identifier as a Long, the same type that ManageEmail_CleanUp and
    ''' Calendar_ImportUpdateNote take as ActionID, whereas the sibling move operations only report
    ''' success as a Boolean.
    ''' </summary>
    Function ManageEmail_MoveToNewAction(parameterCollection As SqlParameterCollection) As Long
    Function ManageEmail_MoveToExistingAction(parameterCollection As SqlParameterCollection) As Boolean
    Function ManageEmail_MoveConfirm(parameterCollection As SqlParameterCollection) As Boolean
    Function ManageEmail_RemoveFromAction(EmailIDParameter As SqlParameter) As Boolean
    Sub ManageEmail_CleanUp(parameterCollection As SqlParameterCollection, ActionID As Long, DeletedFromAction As Boolean)

    'Email Export
    Sub Email_RoutingingRulesArchive()
    Sub Email_RoutingingRulesGetRouteToClient()
    Sub Email_RoutingingRulesInsertRouteToClient(clientName As String, clientID As Long)
    Sub Email_Stream(FileName As String, fileFullName As String)
    Function Email_PrepSent(parameterCollection As SqlParameterCollection) As DataSet
    Function Email_RoutingingRules(parameterCollection As SqlParameterCollection) As DataSet
    Function Email_Save(parameterCollection As SqlParameterCollection, paramatersLocal As SqlParameterCollection) As DataSet
    Function Email_IsSingleEmailOnAction(ActionIDParameter As SqlParameter) As Integer
    Function Email_BuildClientFolders() As DataSet
    Function Email_SaveAttachments(parameterCollection As SqlParameterCollection) As String
    Sub Email_MoveToNewAction(parameterCollection As SqlParameterCollection)
    Sub Email_DeleteAttachments(EmailAttachIDParameter As SqlParameter)
    Function Email_MoveAttachments(EmailAttachIDParameter As SqlParameter) As String

    Function Email_RoutingRulesLookPhone(parameterCollection As SqlParameterCollection) As DataSet

    Function Email_GetClientInfo(ClientActionIDParameter As SqlParameter) As DataSet

    'Email Export
    Function HandleThisEmail_Attachments(
        item As Outlook._MailItem,
        SaveEmbedded As Boolean,
        UseAttachmentHiddenFlag As Boolean) As Dictionary(Of Integer, String)

    Sub Email_RoutingRulesAddNew(parameterCollection As SqlParameterCollection)
    Function Email_RoutingRulesLoadGrid(parameterCollection As SqlParameterCollection) As DataSet
    Sub Email_RoutingRulesIDU(parameterCollection As SqlParameterCollection)
    ''' <summary>
    ''' Has no As clause, so Visual Basic types the return as Object and callers get an untyped
    ''' result that they must convert themselves.
    ''' </summary>
    Function Email_RoutingRulesEmailUsedInRoute(parameterCollection As SqlParameterCollection)

    'Email export main function 
    Function Email_FixNullEmails(parameterCollection As SqlParameterCollection) As DataSet
    Sub Email_FixNullEmails_NotFound(parameterCollection As SqlParameterCollection)

    'cloud healing
    Function Email_HandeledInCloud(ActionID As Long, EmailID As Long) As Boolean

    'calendar import
    Function Calendar_Import(parameterCollection As SqlParameterCollection) As DataSet
    Sub Calendar_ImportUpdateNote(Note As String, ActionID As Long)
    Function Calendar_GetItemInfo(parameterCollection As SqlParameterCollection) As DataSet

    'calendar export
    Function Calendar_FillActionTemplates() As DataSet
    Sub Calendar_RecreateDeletedAppt(parameterCollection As SqlParameterCollection)
    Sub Calendar_ResetAppointment(parameterCollection As SqlParameterCollection)
    ''' <summary>
    ''' item is passed ByRef, so an implementation may replace the caller's reference; the stored
    ''' value is a Long, the same type that Calendar_GetExtendedProperty returns for a PropName.
    ''' </summary>
    Sub Calendar_AddExtendedProperty(ByRef item As Outlook.AppointmentItem, PropName As String, PropValue As Long)
    Function Calendar_GetExtendedProperty(item As Outlook.AppointmentItem, PropName As String) As Long
    Function Calendar_GetAppointmentOwner(item As Outlook.AppointmentItem) As String

    'SMTPAddress
    Function Email_SMTPAddressLook(EmailAddressParameter As SqlParameter) As String
    Sub Email_SMTPAddressAdd(parameterCollection As SqlParameterCollection)


    ''' <summary>
    ''' SqlParameterCollection has no public constructor in ADO.NET, so this property is the
    ''' interface's own way to hand callers a collection to fill for the members that take one.
    ''' </summary>
    ReadOnly Property GetSqlParameterCollection As SqlParameterCollection
    ReadOnly Property GetProviderName As String
    ReadOnly Property IsAuthorized As Boolean
    ReadOnly Property IsEmailCaptureEnabled As Boolean
    ReadOnly Property Status As DataProviderStatus

    Property Senderemailaddress() As String
    Sub OptionsToFile()
    Sub OptionsToCloud()
    Sub InitDataProvider()
End Interface
