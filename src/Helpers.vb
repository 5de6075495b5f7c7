Imports System.IO

Module Helpers
    ''' <summary>
    ''' A cloud (WCF) channel whose every call is made with no synchronization context on the calling
    ''' thread: Mono's WCF client hands part of a call to the thread's context, which a UI thread
    ''' blocked in that call cannot run.
    ''' </summary>
    Public Function WithoutSyncContext(Of T)(ByVal channel As T) As T
        Return CType(New WithoutSyncContextProxy(GetType(T), channel).GetTransparentProxy(), T)
    End Function

    Private Class WithoutSyncContextProxy
        Inherits Runtime.Remoting.Proxies.RealProxy
        Private ReadOnly m_Channel As Object

        Public Sub New(ByVal channelType As Type, ByVal channel As Object)
            MyBase.New(channelType)
            m_Channel = channel
        End Sub

        Public Overrides Function Invoke(ByVal msg As Runtime.Remoting.Messaging.IMessage) As Runtime.Remoting.Messaging.IMessage
            Dim callMessage As Runtime.Remoting.Messaging.IMethodCallMessage = CType(msg, Runtime.Remoting.Messaging.IMethodCallMessage)
            Dim uiContext As Threading.SynchronizationContext = Threading.SynchronizationContext.Current
            Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
            Try
                Dim result As Object = callMessage.MethodBase.Invoke(m_Channel, callMessage.Args)
                Return New Runtime.Remoting.Messaging.ReturnMessage(result, Nothing, 0, callMessage.LogicalCallContext, callMessage)
            Catch ex As Reflection.TargetInvocationException
                Return New Runtime.Remoting.Messaging.ReturnMessage(ex.InnerException, callMessage)
            Finally
                Threading.SynchronizationContext.SetSynchronizationContext(uiContext)
            End Try
        End Function
    End Class

    Public Function GetBytes(ByVal str As String) As Byte()
        ' Each char takes two bytes in memory order, so "AB" gives 4 bytes. An empty string gives
        ' an empty array.
        Dim bytes(str.Length * 2 - 1) As Byte
        Buffer.BlockCopy(str.ToCharArray(), 0, bytes, 0, bytes.Length)
        Return bytes
    End Function
    Public Sub LaunchBrowser(ByVal Link As String)
        Try
            Dim LbrowserPath As String = String.Empty
            Dim LbrowserKey As Microsoft.Win32.RegistryKey = Nothing
            Try
                'Get Default Browser using the registry
                LbrowserKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("HTTP\shell\open\command", False)

                'Get & Set Default Browser EXE Path
                LbrowserPath = LbrowserKey.GetValue(Nothing).ToString().ToLower().Replace("""", "")

                ' This cuts the command down to the exe path. For example, c:\b\x.exe -url %1
                ' becomes c:\b\x.exe.
                If Not LbrowserPath.EndsWith("exe") Then
                    'Get & Set Default Browser EXE Path
                    LbrowserPath = LbrowserPath.Substring(0, LbrowserPath.LastIndexOf(".exe") + 4)
                End If
            Finally
                ' The key is closed even when reading the value fails.
                If LbrowserKey IsNot Nothing Then
                    LbrowserKey.Close()
                End If
            End Try
            'Create New Process for Default Browser & Launch the WebSite using same browser
            System.Diagnostics.Process.Start(LbrowserPath, Link)
        Catch ex As Exception
            Try
                ' Fall back to the shell's default handler for the link.
                System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo(Link) With {.UseShellExecute = True})
            Catch ex2 As Exception
                AddinModule.MyDebug.HandleLogMsg("ERROR", "LaunchBrowser", "Unable to open " & Link & ": " & ex2.Message)
            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Returns 0 when the file is missing or can be opened for exclusive write, and -1 when opening
    ''' fails.
    ''' </summary>
    Function isFileInUse(ByVal sFileName As String) As Integer

        Dim oFs As FileStream = Nothing

        Try
            If Not My.Computer.FileSystem.FileExists(sFileName) Then
                Return False
            End If


            Try
                ' FileShare.None makes the open fail while any other handle to the file is open.
                oFs = New FileStream(sFileName, FileMode.OpenOrCreate, FileAccess.Write, FileShare.None)

            Catch ex As Exception
                'Set Error number.
                Return -1

            End Try


            If oFs.CanWrite Then
                oFs.Close()
                Return False
            Else
                oFs.Close()
                Return True
            End If

        Catch
            Return False
        Finally
            If oFs IsNot Nothing Then
                Try
                    oFs.Close()
                Catch ex As Exception
                End Try
            End If

        End Try
    End Function
End Module
