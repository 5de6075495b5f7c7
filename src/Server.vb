Imports System.Runtime.Remoting.Channels
Module Server
    ''' <summary>
    ''' Registers an IPC server channel unless one already exists under either this name or
    ''' AddinModule.s_IPCChannelName. It then publishes ImplementationClass as a singleton at
    ''' "server.rem" and records the channel URI in a file if none exists. Errors are logged and
    ''' passed to HandleError, not rethrown.
    ''' </summary>
    Public Sub StartServer(ByVal IPCChannel As String)
        Dim IPCChannelNamePath As String = "ipc://" + IPCChannel
        Try
            Dim ChannelExists As Boolean = False
            ' OfType skips client channels, so only server channels count as already present.
            For Each IPCChannelName As Ipc.IpcServerChannel In ChannelServices.RegisteredChannels.OfType(Of Ipc.IpcServerChannel)()
                Dim iChannelString As String = IPCChannelName.GetChannelUri()
                If iChannelString = IPCChannelNamePath Then
                    ChannelExists = True
                    Exit For
                ElseIf iChannelString = "ipc://" + AddinModule.s_IPCChannelName Then
                    ChannelExists = True
                    Exit For
                End If
            Next
            If Not ChannelExists Then
                Dim props As IDictionary = New System.Collections.Hashtable()
                props("Name") = String.Empty
                ' portName fixes the URI that both the duplicate check above and KillServer
                ' compare against.
                props("portName") = IPCChannel
                props("exclusiveAddressUse") = False
                ChannelServices.RegisterChannel(New Ipc.IpcServerChannel(props, Nothing), False)
                ' The service stays registered after KillServer; a second registration would throw.
                If Not Runtime.Remoting.RemotingConfiguration.GetRegisteredWellKnownServiceTypes().Any(Function(w) w.ObjectUri = "server.rem") Then Runtime.Remoting.RemotingConfiguration.RegisterWellKnownServiceType(GetType(ImplementationClass), "server.rem", Runtime.Remoting.WellKnownObjectMode.Singleton)
            End If
            ' The file is written only when absent, so an existing file keeps its old URI until
            ' KillIPCConfigFile removes it.
            If My.Computer.FileSystem.FileExists(AddinModule.s_FolderWatcherName & "IPCChannel") = False Then
                My.Computer.FileSystem.WriteAllText(AddinModule.s_FolderWatcherName & "IPCChannel", IPCChannelNamePath, True)

                ' The file ends as XML for a DataSet with table "IPC" and one row in column
                ' IPCChannelUri; readers depend on that shape.
                Dim DS As New DataSet
                Dim DT As DataTable = DS.Tables.Add("IPC")
                DT.Columns.Add("IPCChannelUri", GetType(String))
                DT.Rows.Add(IPCChannelNamePath)
                DS.WriteXml(AddinModule.s_FolderWatcherName & "IPCChannel")
            End If
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("ERROR", "StartServer", "ERROR " & ex.Message & vbCrLf & ex.StackTrace)
            AddinModule.MyDebug.HandleError(ex, "StartServer")
        End Try
    End Sub
    ''' <summary>
    ''' Unregisters only the channel whose URI matches s_IPCChannelName. A channel that StartServer
    ''' opened under another name stays registered.
    ''' </summary>
    Public Sub KillServer()
        Try
            For Each c As Ipc.IpcServerChannel In ChannelServices.RegisteredChannels.OfType(Of Ipc.IpcServerChannel)()
                'Converts to String for comparison
                If c.GetChannelUri() = "ipc://" & AddinModule.s_IPCChannelName Then
                    ChannelServices.UnregisterChannel(c)
                End If
            Next
        Catch ex As Exception
            ' Unlike StartServer, this only logs the error and does not call HandleError.
            AddinModule.MyDebug.HandleLogMsg("ERROR", "KillServer", "ERROR " & ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Has no error handling, so a failed delete throws to the caller. Deleting the file lets the
    ''' next StartServer write it again.
    ''' </summary>
    Public Sub KillIPCConfigFile()
        If My.Computer.FileSystem.FileExists(AddinModule.s_FolderWatcherName & "IPCChannel") Then
            My.Computer.FileSystem.DeleteFile(AddinModule.s_FolderWatcherName & "IPCChannel")
        End If
    End Sub
End Module
