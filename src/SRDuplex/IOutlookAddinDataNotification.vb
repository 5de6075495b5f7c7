' Declares a duplex WCF contract: the client calls Subscribe, Unsubscribe and
' SubscriberCallForUpdates, and the service pushes data back through UpdateData on
' IOutlookAddinDataNotificationCallback. Every operation is one-way, so none returns a value, and
' the caller gets no reply or fault from the service. The CallbackContract setting requires a
' binding that supports duplex communication. IJxRecordUpdateCallback is a separate contract with
' its own configuration name.
Imports System.ServiceModel

Namespace SRDuplex
    <System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")>
    <ServiceContract(ConfigurationName:="SRDuplex.IOutlookAddinDataNotification", CallbackContract:=GetType(IOutlookAddinDataNotificationCallback))>
    Public Interface IOutlookAddinDataNotification

        <OperationContract(IsOneWay:=True, Action:="http://tempuri.org/IOutlookAddinDataNotification/Subscribe")>
        Sub Subscribe(OfficeID As Guid, UserID As Guid, AutoSync As Boolean, LastSyncTS As Integer, LastEmailSyncTS As Integer, PrepForExport As Boolean)

        <OperationContract(IsOneWay:=True, Action:="http://tempuri.org/IOutlookAddinDataNotification/Unsubscribe")>
        Sub Unsubscribe(OfficeID As Guid, UserID As Guid)

        ''' <summary>
        ''' Takes the same arguments as Subscribe, so each request for updates sends the sync
        ''' timestamps and flags again.
        ''' </summary>
        <OperationContract(IsOneWay:=True, Action:="http://tempuri.org/IOutlookAddinDataNotification/SubscriberCallForUpdates")>
        Sub SubscriberCallForUpdates(OfficeID As Guid, UserID As Guid, AutoSync As Boolean, LastSyncTS As Integer, LastEmailSyncTS As Integer, PrepForExport As Boolean)

    End Interface

    <System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")>
    Public Interface IOutlookAddinDataNotificationCallback
        <OperationContract(IsOneWay:=True, Action:="http://tempuri.org/IOutlookAddinDataNotification/UpdateData")>
        Sub UpdateData(model As CallBackModels)
    End Interface
    <System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")>
    <ServiceContract(ConfigurationName:="SRDuplex.IJxRecordUpdateCallback")>
    Public Interface IJxRecordUpdateCallback
        <OperationContract(IsOneWay:=True, Action:="http://tempuri.org/IJxRecordUpdateCallback/SendUpdates")>
        Sub SendUpdates(OfficeID As Guid, connectionString As String)
    End Interface
End Namespace
