Option Strict On
Option Infer On

Namespace SRData
    
    ''' <summary>
    ''' Proxy for IOutlookAddinData. Each method passes its arguments unchanged to the same-named
    ''' operation on the channel that ClientBase creates, and returns that operation's result. There
    ''' is no validation, retry or caching here, so service faults and communication exceptions
    ''' reach the caller directly. After a fault the client's channel cannot be reused, so the
    ''' caller must abort it and build a new client.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class OutlookAddinDataClient
        Inherits System.ServiceModel.ClientBase(Of IOutlookAddinData)
        Implements IOutlookAddinData
        
        ''' <summary>
        ''' Takes binding and address from the client endpoint in configuration for this contract.
        ''' Construction fails if no endpoint is configured, or if several are and none is named.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Selects a configured endpoint element by its name attribute and uses that element's
        ''' binding and address.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Keeps the named endpoint's configured binding but replaces its address. The string must
        ''' form a valid absolute URI, or construction throws.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Builds the client entirely from code, with no configuration file involved.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Most operations follow this shape: an array of SqlParameterModel name/value pairs plus
        ''' the caller's SenderModel. The array, including Nothing or an empty array, is sent as is,
        ''' and a DataSet comes back.
        ''' </summary>
        Public Function AddinVersionCheck(ByVal parameterCollection As SqlParameterModel(), ByVal senderModel As SenderModel) As System.Data.DataSet Implements IOutlookAddinData.AddinVersionCheck
            Return MyBase.Channel.AddinVersionCheck(parameterCollection, senderModel)
        End Function
        
        ''' <summary>
        ''' One of three operations that send no SenderModel. Here an Integer is sent and an Integer
        ''' is returned.
        ''' </summary>
        Public Function GetEndpointAddinVersion(ByVal UserVersion As Integer) As Integer Implements IOutlookAddinData.GetEndpointAddinVersion
            Return MyBase.Channel.GetEndpointAddinVersion(UserVersion)
        End Function
        
        ''' <summary>
        ''' Takes no arguments and returns the service's string unchanged.
        ''' </summary>
        Public Function GetCompanyEndpointUri() As String Implements IOutlookAddinData.GetCompanyEndpointUri
            Return MyBase.Channel.GetCompanyEndpointUri
        End Function
        
        ''' <summary>
        ''' Sends only the SenderModel, which carries the Options array of AddinOptionModel entries.
        ''' The call blocks until the service replies, even though nothing is returned.
        ''' </summary>
        Public Sub SaveOptions(ByVal sender As SenderModel) Implements IOutlookAddinData.SaveOptions
            MyBase.Channel.SaveOptions(sender)
        End Sub
        
        ''' <summary>
        ''' Takes no arguments and returns a SenderModel, the same type that the other operations
        ''' take as their sender argument.
        ''' </summary>
        Public Function InitUser() As SenderModel Implements IOutlookAddinData.InitUser
            Return MyBase.Channel.InitUser
        End Function
        
        ''' <summary>
        ''' The DataSet comes back with its schema and rows intact, so callers read tables by the
        ''' names the service uses.
        ''' </summary>
        Public Function SeachForClient(ByVal parameterCollection As SqlParameterModel(), ByVal senderModel As SenderModel) As System.Data.DataSet Implements IOutlookAddinData.SeachForClient
            Return MyBase.Channel.SeachForClient(parameterCollection, senderModel)
        End Function
        
        ''' <summary>
        ''' Takes a single SqlParameterModel instead of an array and returns the service's Boolean
        ''' directly.
        ''' </summary>
        Public Function ActionExists(ByVal ActionIDParameter As SqlParameterModel, ByVal senderModel As SenderModel) As Boolean Implements IOutlookAddinData.ActionExists
            Return MyBase.Channel.ActionExists(ActionIDParameter, senderModel)
        End Function
        
        ''' <summary>
        ''' Returns nothing, so the only sign of failure is an exception from the channel.
        ''' </summary>
        Public Sub UpdateLastTS(ByVal parameterCollection As SqlParameterModel(), ByVal senderModel As SenderModel) Implements IOutlookAddinData.UpdateLastTS
            MyBase.Channel.UpdateLastTS(parameterCollection, senderModel)
        End Sub
        
        ''' <summary>
        ''' Sends only the SenderModel, with no parameter array.
        ''' </summary>
        Public Function GetActionTemplates(ByVal senderModel As SenderModel) As System.Data.DataSet Implements IOutlookAddinData.GetActionTemplates
            Return MyBase.Channel.GetActionTemplates(senderModel)
        End Function
        
        ''' <summary>
        ''' Like ActionExists, takes one SqlParameterModel instead of an array, but returns a
        ''' DataSet.
        ''' </summary>
        Public Function ManageEmail_Load(ByVal ActionIDParameter As SqlParameterModel, ByVal senderModel As SenderModel) As System.Data.DataSet Implements IOutlookAddinData.ManageEmail_Load
            Return MyBase.Channel.ManageEmail_Load(ActionIDParameter, senderModel)
        End Function
        
        ''' <summary>
        ''' TemplateID travels as a separate typed Guid argument rather than inside the parameter
        ''' array.
        ''' </summary>
        Public Function ManageEmail_MoveToNewAction(ByVal parameterCollection As SqlParameterModel(), ByVal senderModel As SenderModel, ByVal TemplateID As System.Guid) As System.Data.DataSet Implements IOutlookAddinData.ManageEmail_MoveToNewAction
            Return MyBase.Channel.ManageEmail_MoveToNewAction(parameterCollection, senderModel, TemplateID)
        End Function
        
        Public Sub ManageEmail_MoveToExistingAction(ByVal parameterCollection As SqlParameterModel(), ByVal senderModel As SenderModel) Implements IOutlookAddinData.ManageEmail_MoveToExistingAction
            MyBase.Channel.ManageEmail_MoveToExistingAction(parameterCollection, senderModel)
        End Sub
        
        ''' <summary>
        ''' The method name is used exactly as the contract declares it; renaming it here without
        ''' renaming it in IOutlookAddinData breaks the Implements clause.
        ''' </summary>
        Public Sub MangeEmail_RemoveFromAction(ByVal parameterCollection As SqlParameterModel(), ByVal senderModel As SenderModel) Implements IOutlookAddinData.MangeEmail_RemoveFromAction
            MyBase.Channel.MangeEmail_RemoveFromAction(parameterCollection, senderModel)
        End Sub
        
        Public Sub ManageEmail_CleanUp(ByVal parameterCollection As SqlParameterModel(), ByVal senderModel As SenderModel) Implements IOutlookAddinData.ManageEmail_CleanUp
            MyBase.Channel.ManageEmail_CleanUp(parameterCollection, senderModel)
        End Sub
        
        ''' <summary>
        ''' Returns a DataSet, unlike ManageEmail_CleanUp, which returns nothing.
        ''' </summary>
        Public Function ManageEmail_CleanUpCanDelete(ByVal parameterCollection As SqlParameterModel(), ByVal senderModel As SenderModel) As System.Data.DataSet Implements IOutlookAddinData.ManageEmail_CleanUpCanDelete
            Return MyBase.Channel.ManageEmail_CleanUpCanDelete(parameterCollection, senderModel)
        End Function
        
        ''' <summary>
        ''' The Boolean comes straight from the service with no local interpretation.
        ''' </summary>
        Public Function ManageEmail_MoveConfirm(ByVal parameterCollection As SqlParameterModel(), ByVal senderModel As SenderModel) As Boolean Implements IOutlookAddinData.ManageEmail_MoveConfirm
            Return MyBase.Channel.ManageEmail_MoveConfirm(parameterCollection, senderModel)
        End Function
        
        Public Function Email_PrepSent(ByVal parameterCollection As SqlParameterModel(), ByVal senderModel As SenderModel) As System.Data.DataSet Implements IOutlookAddinData.Email_PrepSent
            Return MyBase.Channel.Email_PrepSent(parameterCollection, senderModel)
        End Function
        
        Public Function Email_Save(ByVal parameterCollection As SqlParameterModel(), ByVal senderModel As SenderModel) As System.Data.DataSet Implements IOutlookAddinData.Email_Save
            Return MyBase.Channel.Email_Save(parameterCollection, senderModel)
        End Function
        
        Public Function Email_GetInfo(ByVal parameterCollection As SqlParameterModel(), ByVal senderModel As SenderModel) As System.Data.DataSet Implements IOutlookAddinData.Email_GetInfo
            Return MyBase.Channel.Email_GetInfo(parameterCollection, senderModel)
        End Function
        
        ''' <summary>
        ''' Besides the parameter array and sender, IsPrep, ActionID, EntryID and TemplateID are
        ''' sent as their own typed arguments. Their order must match the contract.
        ''' </summary>
        Public Function HandelEmailAction(ByVal parameterCollection As SqlParameterModel(), ByVal senderModel As SenderModel, ByVal IsPrep As Boolean, ByVal ActionID As Integer, ByVal EntryID As String, ByVal TemplateID As System.Guid) As System.Data.DataSet Implements IOutlookAddinData.HandelEmailAction
            Return MyBase.Channel.HandelEmailAction(parameterCollection, senderModel, IsPrep, ActionID, EntryID, TemplateID)
        End Function
        
        Public Function Email_FixNullEmails(ByVal parameterCollection As SqlParameterModel(), ByVal senderModel As SenderModel) As System.Data.DataSet Implements IOutlookAddinData.Email_FixNullEmails
            Return MyBase.Channel.Email_FixNullEmails(parameterCollection, senderModel)
        End Function
        
        ''' <summary>
        ''' Pairs with Email_FixNullEmails but returns nothing.
        ''' </summary>
        Public Sub Email_FixNullEmails_NotFound(ByVal parameterCollection As SqlParameterModel(), ByVal senderModel As SenderModel) Implements IOutlookAddinData.Email_FixNullEmails_NotFound
            MyBase.Channel.Email_FixNullEmails_NotFound(parameterCollection, senderModel)
        End Sub
        
        Public Function Email_RoutingingRules(ByVal parameterCollection As SqlParameterModel(), ByVal senderModel As SenderModel) As System.Data.DataSet Implements IOutlookAddinData.Email_RoutingingRules
            Return MyBase.Channel.Email_RoutingingRules(parameterCollection, senderModel)
        End Function
        
        Public Function Email_RoutingingRulesGetRouteToClient(ByVal parameterCollection As SqlParameterModel(), ByVal senderModel As SenderModel) As System.Data.DataSet Implements IOutlookAddinData.Email_RoutingingRulesGetRouteToClient
            Return MyBase.Channel.Email_RoutingingRulesGetRouteToClient(parameterCollection, senderModel)
        End Function
        
        ''' <summary>
        ''' Sends a whole DataSet, so its size counts against the binding's message size limits. A
        ''' large set can be rejected before it reaches the service.
        ''' </summary>
        Public Sub Email_RoutingingRulesArchive(ByVal ds As System.Data.DataSet, ByVal senderModel As SenderModel) Implements IOutlookAddinData.Email_RoutingingRulesArchive
            MyBase.Channel.Email_RoutingingRulesArchive(ds, senderModel)
        End Sub
        
        ''' <summary>
        ''' AttPath is forwarded as a plain string; the service decides what to do with it.
        ''' </summary>
        Public Sub Email_BuildClientFolders(ByVal AttPath As String, ByVal senderModel As SenderModel) Implements IOutlookAddinData.Email_BuildClientFolders
            MyBase.Channel.Email_BuildClientFolders(AttPath, senderModel)
        End Sub
        
        ''' <summary>
        ''' Returns a String rather than a DataSet.
        ''' </summary>
        Public Function Email_SaveAttachments(ByVal parameterCollection As SqlParameterModel(), ByVal senderModel As SenderModel) As String Implements IOutlookAddinData.Email_SaveAttachments
            Return MyBase.Channel.Email_SaveAttachments(parameterCollection, senderModel)
        End Function
        
        ''' <summary>
        ''' Returns nothing, unlike ManageEmail_MoveToNewAction, which also takes a TemplateID.
        ''' </summary>
        Public Sub Email_MoveToNewAction(ByVal parameterCollection As SqlParameterModel(), ByVal senderModel As SenderModel) Implements IOutlookAddinData.Email_MoveToNewAction
            MyBase.Channel.Email_MoveToNewAction(parameterCollection, senderModel)
        End Sub
        
        ''' <summary>
        ''' Takes a single parameter, like Email_MoveAttachments below.
        ''' </summary>
        Public Sub Email_DeleteAttachments(ByVal EmailAttachIDParameter As SqlParameterModel, ByVal senderModel As SenderModel) Implements IOutlookAddinData.Email_DeleteAttachments
            MyBase.Channel.Email_DeleteAttachments(EmailAttachIDParameter, senderModel)
        End Sub
        
        Public Sub Email_MoveAttachments(ByVal EmailAttachIDParameter As SqlParameterModel, ByVal senderModel As SenderModel) Implements IOutlookAddinData.Email_MoveAttachments
            MyBase.Channel.Email_MoveAttachments(EmailAttachIDParameter, senderModel)
        End Sub
        
        ''' <summary>
        ''' Follows the same array-plus-sender shape as the email operations and returns a DataSet.
        ''' </summary>
        Public Function Calendar_Import(ByVal parameterCollection As SqlParameterModel(), ByVal senderModel As SenderModel) As System.Data.DataSet Implements IOutlookAddinData.Calendar_Import
            Return MyBase.Channel.Calendar_Import(parameterCollection, senderModel)
        End Function
        
        Public Sub Calendar_ImportUpdateNote(ByVal parameterCollection As SqlParameterModel(), ByVal senderModel As SenderModel) Implements IOutlookAddinData.Calendar_ImportUpdateNote
            MyBase.Channel.Calendar_ImportUpdateNote(parameterCollection, senderModel)
        End Sub
        
        Public Function Calendar_GetItemInfo(ByVal parameterCollection As SqlParameterModel(), ByVal senderModel As SenderModel) As System.Data.DataSet Implements IOutlookAddinData.Calendar_GetItemInfo
            Return MyBase.Channel.Calendar_GetItemInfo(parameterCollection, senderModel)
        End Function
        
        ''' <summary>
        ''' Sends only the SenderModel, the same shape as GetActionTemplates.
        ''' </summary>
        Public Function Calendar_FillActionTemplates(ByVal senderModel As SenderModel) As System.Data.DataSet Implements IOutlookAddinData.Calendar_FillActionTemplates
            Return MyBase.Channel.Calendar_FillActionTemplates(senderModel)
        End Function
    End Class
End Namespace
