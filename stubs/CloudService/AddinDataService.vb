' Stand-in for the cloud web service's data and upload services (contracts SRData.IOutlookAddinData and
' SRData.IOutlookAddinService): each operation the add-in calls hands its arguments to CloudData, which
' does the work over the CRM database. Operations the add-in never calls answer with a fault.
Imports System.ServiceModel
Imports PrivoRio.SRData

Namespace Global.CloudService

    <ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple, IncludeExceptionDetailInFaults:=True)>
    Public Class AddinDataService
        Implements IOutlookAddinData, IOutlookAddinService

        Private ReadOnly m_Data As CloudData

        Public Sub New(data As CloudData)
            m_Data = data
        End Sub

        Private Shared Function NotUsed(name As String) As Exception
            Return New NotSupportedException(name & " is not offered by this service.")
        End Function

#Region "Sign-in, options, version"
        Public Function InitUser() As SenderModel Implements IOutlookAddinData.InitUser
            Return m_Data.InitUser()
        End Function

        Public Function GetCompanyEndpointUri() As String Implements IOutlookAddinData.GetCompanyEndpointUri
            Return CloudServer.Settings.CompanyEndpoints
        End Function

        Public Sub SaveOptions(sender As SenderModel) Implements IOutlookAddinData.SaveOptions
            m_Data.SaveOptions(sender)
        End Sub

        Public Function AddinVersionCheck(parameterCollection() As SqlParameterModel, senderModel As SenderModel) As DataSet Implements IOutlookAddinData.AddinVersionCheck
            Return m_Data.AddinVersionCheck(New CloudParams(parameterCollection))
        End Function

        Public Function GetEndpointAddinVersion(UserVersion As Integer) As Integer Implements IOutlookAddinData.GetEndpointAddinVersion
            Throw NotUsed("GetEndpointAddinVersion")
        End Function
#End Region

#Region "Clients, actions, templates, contacts"
        Public Function SeachForClient(parameterCollection() As SqlParameterModel, senderModel As SenderModel) As DataSet Implements IOutlookAddinData.SeachForClient
            Return m_Data.SeachForClient(New CloudParams(parameterCollection), senderModel)
        End Function

        Public Function ActionExists(ActionIDParameter As SqlParameterModel, senderModel As SenderModel) As Boolean Implements IOutlookAddinData.ActionExists
            Return m_Data.ActionExists(New CloudParams({ActionIDParameter}))
        End Function

        Public Sub UpdateLastTS(parameterCollection() As SqlParameterModel, senderModel As SenderModel) Implements IOutlookAddinData.UpdateLastTS
            m_Data.UpdateLastTS(New CloudParams(parameterCollection), senderModel)
        End Sub

        Public Function GetActionTemplates(senderModel As SenderModel) As DataSet Implements IOutlookAddinData.GetActionTemplates
            Return m_Data.GetActionTemplates()
        End Function

        Public Function Calendar_Import(parameterCollection() As SqlParameterModel, senderModel As SenderModel) As DataSet Implements IOutlookAddinData.Calendar_Import
            Return m_Data.Calendar_Import(New CloudParams(parameterCollection), senderModel)
        End Function

        Public Sub Calendar_ImportUpdateNote(parameterCollection() As SqlParameterModel, senderModel As SenderModel) Implements IOutlookAddinData.Calendar_ImportUpdateNote
            m_Data.Calendar_ImportUpdateNote(New CloudParams(parameterCollection))
        End Sub

        Public Function Calendar_GetItemInfo(parameterCollection() As SqlParameterModel, senderModel As SenderModel) As DataSet Implements IOutlookAddinData.Calendar_GetItemInfo
            Throw NotUsed("Calendar_GetItemInfo")
        End Function

        Public Function Calendar_FillActionTemplates(senderModel As SenderModel) As DataSet Implements IOutlookAddinData.Calendar_FillActionTemplates
            Throw NotUsed("Calendar_FillActionTemplates")
        End Function
#End Region

#Region "Managing the mail of an action"
        Public Function ManageEmail_Load(ActionIDParameter As SqlParameterModel, senderModel As SenderModel) As DataSet Implements IOutlookAddinData.ManageEmail_Load
            Return m_Data.ManageEmail_Load(New CloudParams({ActionIDParameter}))
        End Function

        Public Function ManageEmail_MoveToNewAction(parameterCollection() As SqlParameterModel, senderModel As SenderModel, TemplateID As Guid) As DataSet Implements IOutlookAddinData.ManageEmail_MoveToNewAction
            Return m_Data.ManageEmail_MoveToNewAction(New CloudParams(parameterCollection), senderModel, TemplateID)
        End Function

        Public Sub ManageEmail_MoveToExistingAction(parameterCollection() As SqlParameterModel, senderModel As SenderModel) Implements IOutlookAddinData.ManageEmail_MoveToExistingAction
            m_Data.ManageEmail_MoveToExistingAction(New CloudParams(parameterCollection))
        End Sub

        Public Sub MangeEmail_RemoveFromAction(parameterCollection() As SqlParameterModel, senderModel As SenderModel) Implements IOutlookAddinData.MangeEmail_RemoveFromAction
            m_Data.RemoveFromAction(New CloudParams(parameterCollection))
        End Sub

        Public Sub ManageEmail_CleanUp(parameterCollection() As SqlParameterModel, senderModel As SenderModel) Implements IOutlookAddinData.ManageEmail_CleanUp
            m_Data.ManageEmail_CleanUp(New CloudParams(parameterCollection))
        End Sub

        Public Function ManageEmail_CleanUpCanDelete(parameterCollection() As SqlParameterModel, senderModel As SenderModel) As DataSet Implements IOutlookAddinData.ManageEmail_CleanUpCanDelete
            Return m_Data.ManageEmail_CleanUpCanDelete(New CloudParams(parameterCollection))
        End Function

        Public Function ManageEmail_MoveConfirm(parameterCollection() As SqlParameterModel, senderModel As SenderModel) As Boolean Implements IOutlookAddinData.ManageEmail_MoveConfirm
            Return m_Data.ManageEmail_MoveConfirm(New CloudParams(parameterCollection))
        End Function
#End Region

#Region "Filing mail"
        Public Function HandelEmailAction(parameterCollection() As SqlParameterModel, senderModel As SenderModel, IsPrep As Boolean, ActionID As Integer, EntryID As String, TemplateID As Guid) As DataSet Implements IOutlookAddinData.HandelEmailAction
            Return m_Data.HandelEmailAction(New CloudParams(parameterCollection), senderModel, IsPrep, ActionID, EntryID, TemplateID)
        End Function

        Public Function Email_FixNullEmails(parameterCollection() As SqlParameterModel, senderModel As SenderModel) As DataSet Implements IOutlookAddinData.Email_FixNullEmails
            Return m_Data.Email_FixNullEmails(New CloudParams(parameterCollection), senderModel)
        End Function

        Public Sub Email_FixNullEmails_NotFound(parameterCollection() As SqlParameterModel, senderModel As SenderModel) Implements IOutlookAddinData.Email_FixNullEmails_NotFound
            m_Data.Email_FixNullEmails_NotFound(New CloudParams(parameterCollection))
        End Sub

        Public Function Email_RoutingingRules(parameterCollection() As SqlParameterModel, senderModel As SenderModel) As DataSet Implements IOutlookAddinData.Email_RoutingingRules
            Return m_Data.Email_RoutingingRules(New CloudParams(parameterCollection), senderModel)
        End Function

        Public Function Email_RoutingingRulesGetRouteToClient(parameterCollection() As SqlParameterModel, senderModel As SenderModel) As DataSet Implements IOutlookAddinData.Email_RoutingingRulesGetRouteToClient
            Return m_Data.Email_RoutingingRulesGetRouteToClient(New CloudParams(parameterCollection), senderModel)
        End Function

        Public Sub Email_RoutingingRulesArchive(ds As DataSet, senderModel As SenderModel) Implements IOutlookAddinData.Email_RoutingingRulesArchive
            m_Data.Email_RoutingingRulesArchive(ds, senderModel)
        End Sub

        Public Function UploadEmailMsg(request As EmailMsgModel) As UploadEmailMsgResponse Implements IOutlookAddinService.UploadEmailMsg
            m_Data.UploadEmailMsg(request)
            Return New UploadEmailMsgResponse
        End Function

        Public Function Email_PrepSent(parameterCollection() As SqlParameterModel, senderModel As SenderModel) As DataSet Implements IOutlookAddinData.Email_PrepSent
            Throw NotUsed("Email_PrepSent")
        End Function

        Public Function Email_Save(parameterCollection() As SqlParameterModel, senderModel As SenderModel) As DataSet Implements IOutlookAddinData.Email_Save
            Throw NotUsed("Email_Save")
        End Function

        Public Function Email_GetInfo(parameterCollection() As SqlParameterModel, senderModel As SenderModel) As DataSet Implements IOutlookAddinData.Email_GetInfo
            Throw NotUsed("Email_GetInfo")
        End Function

        Public Sub Email_BuildClientFolders(AttPath As String, senderModel As SenderModel) Implements IOutlookAddinData.Email_BuildClientFolders
            Throw NotUsed("Email_BuildClientFolders")
        End Sub

        Public Function Email_SaveAttachments(parameterCollection() As SqlParameterModel, senderModel As SenderModel) As String Implements IOutlookAddinData.Email_SaveAttachments
            Throw NotUsed("Email_SaveAttachments")
        End Function

        Public Sub Email_MoveToNewAction(parameterCollection() As SqlParameterModel, senderModel As SenderModel) Implements IOutlookAddinData.Email_MoveToNewAction
            m_Data.Email_MoveToNewAction(New CloudParams(parameterCollection))
        End Sub

        Public Sub Email_DeleteAttachments(EmailAttachIDParameter As SqlParameterModel, senderModel As SenderModel) Implements IOutlookAddinData.Email_DeleteAttachments
            Throw NotUsed("Email_DeleteAttachments")
        End Sub

        Public Sub Email_MoveAttachments(EmailAttachIDParameter As SqlParameterModel, senderModel As SenderModel) Implements IOutlookAddinData.Email_MoveAttachments
            Throw NotUsed("Email_MoveAttachments")
        End Sub
#End Region
    End Class
End Namespace
