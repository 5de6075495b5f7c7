' Stand-in for the cloud web service's notification service (duplex contract
' SRDuplex.IOutlookAddinDataNotification on net.tcp): Subscribe and SubscriberCallForUpdates answer
' through the caller's callback, UpdateData, with the CRM's e-mail address and contact changes
' since the time stamps given.
Imports System.ServiceModel
Imports PrivoRio.SRDuplex

Namespace Global.CloudService

    <ServiceBehavior(InstanceContextMode:=InstanceContextMode.PerSession, ConcurrencyMode:=ConcurrencyMode.Reentrant, IncludeExceptionDetailInFaults:=True)>
    Public Class NotificationService
        Implements IOutlookAddinDataNotification

        Public Sub Subscribe(OfficeID As Guid, UserID As Guid, AutoSync As Boolean, LastSyncTS As Integer, LastEmailSyncTS As Integer, PrepForExport As Boolean) Implements IOutlookAddinDataNotification.Subscribe
            SendUpdates(UserID, LastSyncTS, LastEmailSyncTS)
        End Sub

        Public Sub SubscriberCallForUpdates(OfficeID As Guid, UserID As Guid, AutoSync As Boolean, LastSyncTS As Integer, LastEmailSyncTS As Integer, PrepForExport As Boolean) Implements IOutlookAddinDataNotification.SubscriberCallForUpdates
            SendUpdates(UserID, LastSyncTS, LastEmailSyncTS)
        End Sub

        Public Sub Unsubscribe(OfficeID As Guid, UserID As Guid) Implements IOutlookAddinDataNotification.Unsubscribe
        End Sub

        Private Sub SendUpdates(userID As Guid, lastSyncTS As Integer, lastEmailSyncTS As Integer)
            Dim callback = OperationContext.Current.GetCallbackChannel(Of IOutlookAddinDataNotificationCallback)()
            Try
                callback.UpdateData(CloudServer.Data.GetUpdates(userID, lastSyncTS, lastEmailSyncTS))
            Catch ex As Exception
                Console.Error.WriteLine("UpdateData: " & ex.Message)
            End Try
        End Sub
    End Class
End Namespace
