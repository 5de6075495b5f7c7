' Declares a separate WCF contract with one request-reply operation that sends an EmailMsgModel
' and returns an UploadEmailMsgResponse, configured under its own endpoint name.
Imports System.ServiceModel

Namespace SRData
    <System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")>
    <ServiceContract(ConfigurationName:="SRData.IOutlookAddinService")>
    Public Interface IOutlookAddinService
        <OperationContract(Action:="http://tempuri.org/IOutlookAddinService/UploadEmailMsg", ReplyAction:="http://tempuri.org/IOutlookAddinService/UploadEmailMsgResponse")>
        Function UploadEmailMsg(request As EmailMsgModel) As UploadEmailMsgResponse

    End Interface
End Namespace
