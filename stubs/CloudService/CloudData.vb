Imports PrivoRio.SRData
Imports PrivoRio.SRDuplex
Namespace Global.CloudService
    Public Class CloudData
        Private ReadOnly m_Settings As CloudSettings
        Public Sub New(settings As CloudSettings)
            m_Settings = settings
        End Sub
        Public Function InitUser() As SenderModel
            Return New SenderModel With {.AuthToken = Guid.NewGuid.ToString, .UIEmpID = m_Settings.UIEmpID}
        End Function
        Public Sub SaveOptions(sender As SenderModel)
        End Sub
        Public Function AddinVersionCheck(p As CloudParams) As DataSet
            Return New DataSet
        End Function
        Public Function SeachForClient(p As CloudParams, sender As SenderModel) As DataSet
            Dim ds As New DataSet
            Dim t = ds.Tables.Add("T")
            t.Columns.Add("ID", GetType(Integer))
            t.Columns.Add("Record Name", GetType(String))
            t.Rows.Add(1, p.Text("LastName"))
            Return ds
        End Function
        Public Function ActionExists(p As CloudParams) As Boolean
            Return True
        End Function
        Public Sub UpdateLastTS(p As CloudParams, sender As SenderModel)
        End Sub
        Public Function GetActionTemplates() As DataSet
            Return New DataSet
        End Function
        Public Function Calendar_Import(p As CloudParams, sender As SenderModel) As DataSet
            Return New DataSet
        End Function
        Public Function ManageEmail_Load(p As CloudParams) As DataSet
            Return New DataSet
        End Function
        Public Function ManageEmail_MoveToNewAction(p As CloudParams, sender As SenderModel, templateID As Guid) As DataSet
            Return New DataSet
        End Function
        Public Sub ManageEmail_MoveToExistingAction(p As CloudParams)
        End Sub
        Public Sub RemoveFromAction(p As CloudParams)
        End Sub
        Public Sub ManageEmail_CleanUp(p As CloudParams)
        End Sub
        Public Function ManageEmail_CleanUpCanDelete(p As CloudParams) As DataSet
            Return New DataSet
        End Function
        Public Function ManageEmail_MoveConfirm(p As CloudParams) As Boolean
            Return True
        End Function
        Public Function HandelEmailAction(p As CloudParams, sender As SenderModel, isPrep As Boolean, actionID As Integer, entryID As String, templateID As Guid) As DataSet
            Return New DataSet
        End Function
        Public Function Email_FixNullEmails(p As CloudParams, sender As SenderModel) As DataSet
            Return New DataSet
        End Function
        Public Sub Email_FixNullEmails_NotFound(p As CloudParams)
        End Sub
        Public Function Email_RoutingingRules(p As CloudParams, sender As SenderModel) As DataSet
            Return New DataSet
        End Function
        Public Function Email_RoutingingRulesGetRouteToClient(p As CloudParams, sender As SenderModel) As DataSet
            Return New DataSet
        End Function
        Public Sub Email_RoutingingRulesArchive(ds As DataSet, sender As SenderModel)
        End Sub
        Public Sub UploadEmailMsg(request As EmailMsgModel)
            Using f = IO.File.Create(IO.Path.Combine(m_Settings.MsgFolder, request.EmailID & ".msg"))
                request.FileByteStream.CopyTo(f)
            End Using
        End Sub
        Public Function GetUpdates(userID As Guid, lastSyncTS As Integer, lastEmailSyncTS As Integer) As CallBackModels
            Return New CallBackModels With {.EmailAddresses = {New OutlookDataNotificationModel With {.EmailAddress = "a@b.c", .TableTS = 5}}}
        End Function
    End Class
End Namespace
