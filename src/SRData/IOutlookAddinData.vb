' Defines the client-side WCF service contract for the remote add-in data service, covering many
' IOutlookDataProvider operations in a form that can be serialized. SQL parameters travel as
' arrays of SqlParameterModel instead of a SqlParameterCollection, and most operations also carry
' a SenderModel, the type that InitUser returns. Every operation is request-reply, so even a Sub
' waits for the service's reply, and service faults come back to the caller. Results come back as
' a DataSet, String, Integer, Boolean or SenderModel.
Imports System.ServiceModel

Namespace SRData
    ''' <summary>
    ''' ConfigurationName is the name the client endpoint configuration must use to find this
    ''' contract; renaming the interface leaves the binding intact, but changing this string without
    ''' updating the configuration breaks it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")>
    <ServiceContract(ConfigurationName:="SRData.IOutlookAddinData")>
    Public Interface IOutlookAddinData
        ''' <summary>
        ''' Action and ReplyAction are the SOAP action values that WCF matches on both sides; they
        ''' must equal the service's strings exactly, or that call fails to dispatch.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/AddinVersionCheck", ReplyAction:="http://tempuri.org/IOutlookAddinData/AddinVersionCheckResponse")>
        Function AddinVersionCheck(parameterCollection As SqlParameterModel(), senderModel As SenderModel) As DataSet
        ''' <summary>
        ''' Needs no SenderModel; GetCompanyEndpointUri and InitUser are the other operations
        ''' without one.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/GetEndpointAddinVersion", ReplyAction:="http://tempuri.org/IOutlookAddinData/GetEndpointAddinVersionResponse")>
        Function GetEndpointAddinVersion(UserVersion As Integer) As Integer

        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/GetCompanyEndpointUri", ReplyAction:="http://tempuri.org/IOutlookAddinData/GetCompanyEndpointUriResponse")>
        Function GetCompanyEndpointUri() As String

        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/SaveOptions", ReplyAction:="http://tempuri.org/IOutlookAddinData/SaveOptionsResponse")>
        Sub SaveOptions(sender As SenderModel)

        ''' <summary>
        ''' Takes nothing and returns a SenderModel, the same type that most other operations take
        ''' as their identifying argument.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/InitUser", ReplyAction:="http://tempuri.org/IOutlookAddinData/InitUserResponse")>
        Function InitUser() As SenderModel

        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/SeachForClient", ReplyAction:="http://tempuri.org/IOutlookAddinData/SeachForClientResponse")>
        Function SeachForClient(parameterCollection As SqlParameterModel(), senderModel As SenderModel) As DataSet

        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/ActionExists", ReplyAction:="http://tempuri.org/IOutlookAddinData/ActionExistsResponse")>
        Function ActionExists(ActionIDParameter As SqlParameterModel, senderModel As SenderModel) As Boolean

        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/UpdateLastTS", ReplyAction:="http://tempuri.org/IOutlookAddinData/UpdateLastTSResponse")>
        Sub UpdateLastTS(parameterCollection As SqlParameterModel(), senderModel As SenderModel)

        ''' <summary>
        ''' Has the same signature as Calendar_FillActionTemplates: it takes only the SenderModel
        ''' and returns a DataSet.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/GetActionTemplates", ReplyAction:="http://tempuri.org/IOutlookAddinData/GetActionTemplatesResponse")>
        Function GetActionTemplates(senderModel As SenderModel) As DataSet

        'Email Ribbon
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/ManageEmail_Load", ReplyAction:="http://tempuri.org/IOutlookAddinData/ManageEmail_LoadResponse")>
        Function ManageEmail_Load(ActionIDParameter As SqlParameterModel, senderModel As SenderModel) As DataSet
        ''' <summary>
        ''' Returns a DataSet and takes a TemplateID Guid, whereas
        ''' IOutlookDataProvider.ManageEmail_MoveToNewAction takes only a collection and returns a
        ''' Long, so the two signatures do not map one to one.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/ManageEmail_MoveToNewAction", ReplyAction:="http://tempuri.org/IOutlookAddinData/ManageEmail_MoveToNewActionResponse")>
        Function ManageEmail_MoveToNewAction(parameterCollection As SqlParameterModel(), senderModel As SenderModel, TemplateID As Guid) As DataSet
        ''' <summary>
        ''' A Sub here, although the IOutlookDataProvider counterpart returns a Boolean; because the
        ''' call is request-reply, a failure can still reach the caller as a fault.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/ManageEmail_MoveToExistingAction", ReplyAction:="http://tempuri.org/IOutlookAddinData/ManageEmail_MoveToExistingActionResponse")>
        Sub ManageEmail_MoveToExistingAction(parameterCollection As SqlParameterModel(), senderModel As SenderModel)
        ''' <summary>
        ''' The method name and its Action string both use MangeEmail; the service dispatches on the
        ''' Action string, so that string has to stay identical to the service's.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/MangeEmail_RemoveFromAction", ReplyAction:="http://tempuri.org/IOutlookAddinData/MangeEmail_RemoveFromActionResponse")> Sub MangeEmail_RemoveFromAction(parameterCollection As SqlParameterModel(), senderModel As SenderModel)
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/ManageEmail_CleanUp", ReplyAction:="http://tempuri.org/IOutlookAddinData/ManageEmail_CleanUpResponse")>
        Sub ManageEmail_CleanUp(parameterCollection As SqlParameterModel(), senderModel As SenderModel)
        ''' <summary>
        ''' Returns a DataSet and has no IOutlookDataProvider counterpart, unlike
        ''' ManageEmail_CleanUp above it.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/ManageEmail_CleanUpCanDelete", ReplyAction:="http://tempuri.org/IOutlookAddinData/ManageEmail_CleanUpCanDeleteResponse")>
        Function ManageEmail_CleanUpCanDelete(parameterCollection As SqlParameterModel(), senderModel As SenderModel) As DataSet
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/ManageEmail_MoveConfirm", ReplyAction:="http://tempuri.org/IOutlookAddinData/ManageEmail_MoveConfirmResponse")>
        Function ManageEmail_MoveConfirm(parameterCollection As SqlParameterModel(), senderModel As SenderModel) As Boolean

        'Email Export
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/Email_PrepSent", ReplyAction:="http://tempuri.org/IOutlookAddinData/Email_PrepSentResponse")> Function Email_PrepSent(parameterCollection As SqlParameterModel(), senderModel As SenderModel) As DataSet
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/Email_Save", ReplyAction:="http://tempuri.org/IOutlookAddinData/Email_SaveResponse")> Function Email_Save(parameterCollection As SqlParameterModel(), senderModel As SenderModel) As DataSet
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/Email_GetInfo", ReplyAction:="http://tempuri.org/IOutlookAddinData/Email_GetInfoResponse")> Function Email_GetInfo(parameterCollection As SqlParameterModel(), senderModel As SenderModel) As DataSet
        ''' <summary>
        ''' ActionID is an Integer here, while IOutlookDataProvider passes action IDs as Long, so
        ''' only values within Int32 range (up to 2147483647) can be sent; a Long such as 2147483648
        ''' cannot be narrowed into it. IsPrep, EntryID and TemplateID travel as separate arguments
        ''' beside the parameter array.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/HandelEmailAction", ReplyAction:="http://tempuri.org/IOutlookAddinData/HandelEmailActionResponse")> Function HandelEmailAction(parameterCollection As SqlParameterModel(), senderModel As SenderModel, IsPrep As Boolean, ActionID As Integer, EntryID As String, TemplateID As Guid) As DataSet
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/Email_FixNullEmails", ReplyAction:="http://tempuri.org/IOutlookAddinData/Email_FixNullEmailsResponse")> Function Email_FixNullEmails(parameterCollection As SqlParameterModel(), senderModel As SenderModel) As DataSet
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/Email_FixNullEmails_NotFound", ReplyAction:="http://tempuri.org/IOutlookAddinData/Email_FixNullEmails_NotFoundResponse")> Sub Email_FixNullEmails_NotFound(parameterCollection As SqlParameterModel(), senderModel As SenderModel)
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/Email_RoutingingRules", ReplyAction:="http://tempuri.org/IOutlookAddinData/Email_RoutingingRulesResponse")> Function Email_RoutingingRules(parameterCollection As SqlParameterModel(), senderModel As SenderModel) As DataSet
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/Email_RoutingingRulesGetRouteToClient", ReplyAction:="http://tempuri.org/IOutlookAddinData/Email_RoutingingRulesGetRouteToClientResponse")> Function Email_RoutingingRulesGetRouteToClient(parameterCollection As SqlParameterModel(), senderModel As SenderModel) As DataSet
        ''' <summary>
        ''' Takes a whole DataSet as its payload instead of a SqlParameterModel array, so the rows
        ''' themselves are serialized to the service.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/Email_RoutingingRulesArchive", ReplyAction:="http://tempuri.org/IOutlookAddinData/Email_RoutingingRulesArchiveResponse")> Sub Email_RoutingingRulesArchive(ds As DataSet, senderModel As SenderModel)
        ''' <summary>
        ''' A Sub that takes an AttPath string, whereas
        ''' IOutlookDataProvider.Email_BuildClientFolders takes nothing and returns a DataSet.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/Email_BuildClientFolders", ReplyAction:="http://tempuri.org/IOutlookAddinData/Email_BuildClientFoldersResponse")> Sub Email_BuildClientFolders(AttPath As String, senderModel As SenderModel)

        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/Email_SaveAttachments", ReplyAction:="http://tempuri.org/IOutlookAddinData/Email_SaveAttachmentsResponse")> Function Email_SaveAttachments(parameterCollection As SqlParameterModel(), senderModel As SenderModel) As String
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/Email_MoveToNewAction", ReplyAction:="http://tempuri.org/IOutlookAddinData/Email_MoveToNewActionResponse")> Sub Email_MoveToNewAction(parameterCollection As SqlParameterModel(), senderModel As SenderModel)
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/Email_DeleteAttachments", ReplyAction:="http://tempuri.org/IOutlookAddinData/Email_DeleteAttachmentsResponse")> Sub Email_DeleteAttachments(EmailAttachIDParameter As SqlParameterModel, senderModel As SenderModel)
        ''' <summary>
        ''' A Sub here, while the IOutlookDataProvider counterpart returns a String, so no value
        ''' comes back from this call.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/Email_MoveAttachments", ReplyAction:="http://tempuri.org/IOutlookAddinData/Email_MoveAttachmentsResponse")> Sub Email_MoveAttachments(EmailAttachIDParameter As SqlParameterModel, senderModel As SenderModel)

        'Appointment Import
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/Calendar_Import", ReplyAction:="http://tempuri.org/IOutlookAddinData/Calendar_ImportResponse")> Function Calendar_Import(parameterCollection As SqlParameterModel(), senderModel As SenderModel) As DataSet
        ''' <summary>
        ''' Takes only the parameter array and the SenderModel, so the note text and action ID that
        ''' IOutlookDataProvider passes as separate arguments can reach the service only inside the
        ''' array.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/Calendar_ImportUpdateNote", ReplyAction:="http://tempuri.org/IOutlookAddinData/Calendar_ImportUpdateNoteResponse")> Sub Calendar_ImportUpdateNote(parameterCollection As SqlParameterModel(), senderModel As SenderModel)
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/Calendar_GetItemInfo", ReplyAction:="http://tempuri.org/IOutlookAddinData/Calendar_GetItemInfoResponse")> Function Calendar_GetItemInfo(parameterCollection As SqlParameterModel(), senderModel As SenderModel) As DataSet
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinData/Calendar_FillActionTemplates", ReplyAction:="http://tempuri.org/IOutlookAddinData/Calendar_FillActionTemplatesResponse")> Function Calendar_FillActionTemplates(senderModel As SenderModel) As DataSet
    End Interface
End Namespace
