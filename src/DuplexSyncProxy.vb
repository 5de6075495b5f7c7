Imports System.ServiceModel
''' <summary>
''' The add-in's end of the cloud's duplex notification channel. The channel goes to
''' s_WCFDuplexEndpoint (net.tcp) with an InstanceContext over EssentialsDuplex, so the service's
''' UpdateData pushes land in EssentialsDuplex.UpdateData. One channel serves the whole add-in; a
''' faulted or closed one is opened again on the next call.
''' </summary>
Public Class DuplexSyncProxy

    Public Delegate Sub SendSubscription_Thread()
    Public Delegate Sub SendSubscriberCallForUpdates_Thread()

    Private Shared s_Lock As New Object
    Private Shared s_Context As InstanceContext = Nothing
    Private Shared s_Factory As DuplexChannelFactory(Of SRDuplex.IOutlookAddinDataNotification) = Nothing
    Private Shared s_Channel As SRDuplex.IOutlookAddinDataNotification = Nothing

    Public Shared Function ChannelIsOpen() As Boolean
        Dim co As ICommunicationObject = TryCast(s_Channel, ICommunicationObject)
        Return co IsNot Nothing AndAlso co.State = CommunicationState.Opened
    End Function

    ''' <summary>
    ''' Subscribe: the service answers through UpdateData with the changes after the local
    ''' cache's last time stamps.
    ''' </summary>
    Public Shared Sub SendSubscribtion()
        Send(False)
    End Sub

    ''' <summary>
    ''' Asks the service for the next batch of updates (after a push of 50 contacts).
    ''' </summary>
    Public Shared Sub SendSubscriberCallForUpdates()
        Send(True)
    End Sub

    Private Shared Sub Send(ByVal CallForUpdates As Boolean)
        Try
            SyncLock s_Lock
                Dim local As New SQLCompact
                ' Saved at sign-in (SQLCompact.SaveSender); Guid.Empty while nobody has signed in.
                Dim OfficeID As Guid = Guid.Empty
                Dim UserID As Guid = Guid.Empty
                Guid.TryParse(local.GetOptionValue("OfficeID", ""), OfficeID)
                Guid.TryParse(local.GetOptionValue("EmpIDGuid", ""), UserID)
                Dim AutoSync As Boolean = (AddinModule.s_ContactSyncOption = "ON")
                Dim LastSyncTS As Integer = CInt(local.GetLastSyncTableTS)
                Dim LastEmailSyncTS As Integer = CInt(local.GetLastEmalTableTS)
                OnChannelThread(Sub()
                                    If Not OpenChannel() Then Exit Sub
                                    If CallForUpdates Then
                                        s_Channel.SubscriberCallForUpdates(OfficeID, UserID, AutoSync, LastSyncTS, LastEmailSyncTS, False)
                                    Else
                                        s_Channel.Subscribe(OfficeID, UserID, AutoSync, LastSyncTS, LastEmailSyncTS, False)
                                    End If
                                End Sub)
                AddinModule.MyDebug.HandleLogMsg("Message", "DuplexSyncProxy", IIf(CallForUpdates, "SubscriberCallForUpdates", "Subscribe") & " LastSyncTS=" & LastSyncTS & " LastEmailSyncTS=" & LastEmailSyncTS)
            End SyncLock
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("ERROR", "DuplexSyncProxy", ex.Message)
            ForceAbort()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the channel work on a thread of its own and waits for it: under Mono, opening or calling
    ''' the channel leaves an ambient transaction on its thread, and the local cache's connections
    ''' opened later on that thread would enlist in it and keep the file locked.
    ''' </summary>
    Private Shared Sub OnChannelThread(ByVal work As Action)
        Dim failure As Exception = Nothing
        Dim worker As New Threading.Thread(Sub()
                                               Try
                                                   work()
                                               Catch ex As Exception
                                                   failure = ex
                                               End Try
                                           End Sub)
        worker.IsBackground = True
        worker.Start()
        worker.Join()
        If failure IsNot Nothing Then Throw failure
    End Sub

    Private Shared Function OpenChannel() As Boolean
        If ChannelIsOpen() Then Return True
        ForceAbort()
        If String.IsNullOrEmpty(AddinModule.s_WCFDuplexEndpoint) Then Return False
        Dim binding As New NetTcpBinding(SecurityMode.None)
        binding.MaxReceivedMessageSize = Integer.MaxValue
        binding.ReaderQuotas = System.Xml.XmlDictionaryReaderQuotas.Max
        binding.ReceiveTimeout = TimeSpan.MaxValue
        s_Context = New InstanceContext(New EssentialsDuplex)
        s_Factory = New DuplexChannelFactory(Of SRDuplex.IOutlookAddinDataNotification)(s_Context, binding, New EndpointAddress(AddinModule.s_WCFDuplexEndpoint))
        s_Channel = s_Factory.CreateChannel()
        CType(s_Channel, ICommunicationObject).Open()
        Return True
    End Function

    ''' <summary>
    ''' Drops the channel at once, whatever its state; the next call opens a new one.
    ''' </summary>
    Public Shared Sub ForceAbort()
        Try
            If s_Channel IsNot Nothing Then CType(s_Channel, ICommunicationObject).Abort()
            If s_Factory IsNot Nothing Then s_Factory.Abort()
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("ERROR", "DuplexSyncProxy.ForceAbort", ex.Message)
        End Try
        s_Channel = Nothing
        s_Factory = Nothing
        s_Context = Nothing
    End Sub

    ''' <summary>
    ''' Support console: opens the channel and tells whether it is open.
    ''' </summary>
    Public Shared Sub TestService()
        Try
            SyncLock s_Lock
                OnChannelThread(Sub() OpenChannel())
            End SyncLock
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("ERROR", "DuplexSyncProxy.TestService", ex.Message)
            ForceAbort()
        End Try
        MsgBox("Duplex Endpoint: " & AddinModule.s_WCFDuplexEndpoint & vbCrLf & "Channel open: " & ChannelIsOpen().ToString, MsgBoxStyle.Information, "Ixrenia Cloud")
    End Sub

End Class
