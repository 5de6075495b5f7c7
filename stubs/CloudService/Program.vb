' Stand-in for the cloud web service's hosting: the program that the add-in's web-service endpoints
' (SRData.IOutlookAddinData, SRData.IOutlookAddinService and the duplex SRDuplex.IOutlookAddinDataNotification)
' reach on this machine.
'
' Start:  mono CloudService.exe [--httpport 8733] [--tcpport 8734] [--db crm.db] [--user user]
'                               [--password password] [--empid 1] [--msgfolder <dir>]
'                               [--minversion 4.0.70.0] [--versionhelpurl <url>]
' --db is the CRM's SQLite file (the one stubs/CrmDatabase serves); --user/--password/--empid are the
' one user InitUser answers for (the CRM employee EmpID); uploaded .msg files go to --msgfolder
' (default <temp>/CloudServiceMsgs). The same names can sit as keys in CloudService.exe.config
' <appSettings>; the command line wins. Once the hosts are open the program writes one line
' "CloudService ready <urlBase>,<dataEndpoint>,<duplexEndpoint>" and serves until it is killed.
Imports System.Configuration
Imports System.ServiceModel

Namespace Global.CloudService

    ''' <summary>The settings the service runs with.</summary>
    Public Class CloudSettings
        Public HttpPort As Integer = 8733
        Public TcpPort As Integer = 8734
        Public CrmDatabase As String = "crm.db"
        Public UserName As String = "user"
        ' Held only: under Mono the add-in's channel carries no user name or password the service
        ' could read (DESIGN.md), so InitUser answers for this user whatever was typed.
        Public Password As String = "password"
        Public UIEmpID As Integer = 1
        Public MsgFolder As String = ""
        Public MinVersion As String = ""
        Public VersionHelpURL As String = ""

        ''' <summary>Reads appSettings first, then "--name value" arguments.</summary>
        Public Shared Function Load(args As String()) As CloudSettings
            Dim s As New CloudSettings
            For Each key As String In ConfigurationManager.AppSettings.AllKeys
                s.SetValue(key, ConfigurationManager.AppSettings(key))
            Next
            For i As Integer = 0 To args.Length - 2 Step 2
                s.SetValue(args(i).TrimStart("-"c), args(i + 1))
            Next
            Return s
        End Function

        Public Sub SetValue(name As String, value As String)
            Select Case name.ToLower
                Case "httpport" : HttpPort = CInt(value)
                Case "tcpport" : TcpPort = CInt(value)
                Case "db" : CrmDatabase = value
                Case "user" : UserName = value
                Case "password" : Password = value
                Case "empid" : UIEmpID = CInt(value)
                Case "msgfolder" : MsgFolder = value
                Case "minversion" : MinVersion = value
                Case "versionhelpurl" : VersionHelpURL = value
            End Select
        End Sub

        Public ReadOnly Property UrlBase As String
            Get
                Return "http://127.0.0.1:" & HttpPort
            End Get
        End Property

        Public ReadOnly Property DataEndpoint As String
            Get
                Return UrlBase & "/OutlookAddinData"
            End Get
        End Property

        Public ReadOnly Property DuplexEndpoint As String
            Get
                Return "net.tcp://127.0.0.1:" & TcpPort & "/OutlookAddinDataNotification"
            End Get
        End Property

        ''' <summary>The reply of GetCompanyEndpointUri: "urlBase,dataEndpoint,duplexEndpoint".</summary>
        Public ReadOnly Property CompanyEndpoints As String
            Get
                Return UrlBase & "," & DataEndpoint & "," & DuplexEndpoint
            End Get
        End Property
    End Class

    ''' <summary>Opens and closes the two service hosts; usable from a test in the same process.</summary>
    Public Class CloudServer
        Private Shared s_DataHost As ServiceHost
        Private Shared s_DuplexHost As ServiceHost

        Public Shared Property Settings As CloudSettings
        Public Shared Property Data As CloudData

        Public Shared Sub Start(settings As CloudSettings)
            CloudServer.Settings = settings
            If settings.MsgFolder = "" Then settings.MsgFolder = IO.Path.Combine(IO.Path.GetTempPath(), "CloudServiceMsgs")
            IO.Directory.CreateDirectory(settings.MsgFolder)
            Data = New CloudData(settings)

            Dim dataBinding As New BasicHttpBinding(BasicHttpSecurityMode.None)
            dataBinding.MaxReceivedMessageSize = Integer.MaxValue
            dataBinding.ReaderQuotas = Xml.XmlDictionaryReaderQuotas.Max
            Dim streamBinding As New BasicHttpBinding(BasicHttpSecurityMode.None)
            streamBinding.TransferMode = TransferMode.Streamed
            streamBinding.MaxReceivedMessageSize = Integer.MaxValue
            streamBinding.ReaderQuotas = Xml.XmlDictionaryReaderQuotas.Max

            ' The upload address lies under the data address; Mono hands a request to the first
            ' endpoint whose address prefixes it, so the upload endpoint is added first.
            s_DataHost = New ServiceHost(New AddinDataService(Data))
            s_DataHost.AddServiceEndpoint(GetType(PrivoRio.SRData.IOutlookAddinService), streamBinding, settings.DataEndpoint & "/uploadEmailMsg")
            s_DataHost.AddServiceEndpoint(GetType(PrivoRio.SRData.IOutlookAddinData), dataBinding, settings.DataEndpoint)
            s_DataHost.Open()

            Dim tcpBinding As New NetTcpBinding(SecurityMode.None)
            tcpBinding.MaxReceivedMessageSize = Integer.MaxValue
            tcpBinding.ReaderQuotas = Xml.XmlDictionaryReaderQuotas.Max
            s_DuplexHost = New ServiceHost(GetType(NotificationService))
            s_DuplexHost.AddServiceEndpoint(GetType(PrivoRio.SRDuplex.IOutlookAddinDataNotification), tcpBinding, settings.DuplexEndpoint)
            s_DuplexHost.Open()
        End Sub

        Public Shared Sub [Stop]()
            For Each host As ServiceHost In {s_DataHost, s_DuplexHost}
                If host IsNot Nothing Then
                    Try
                        host.Close()
                    Catch ex As Exception
                        host.Abort()
                    End Try
                End If
            Next
            s_DataHost = Nothing
            s_DuplexHost = Nothing
        End Sub
    End Class

    Module Program
        Sub Main(args As String())
            Dim settings As CloudSettings = CloudSettings.Load(args)
            CloudServer.Start(settings)
            Console.WriteLine("CloudService ready " & settings.CompanyEndpoints)
            Threading.Thread.Sleep(Threading.Timeout.Infinite)
        End Sub
    End Module
End Namespace
