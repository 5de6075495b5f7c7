Imports System.Windows.Forms
Imports PrivoRio
Imports Olk = Microsoft.Office.Interop.Outlook

' The add-in's start as the host runs it (module created, Startup, Timer_Init, IntMAPI), the
' configuration the CRM drops into the watched folder, and one window message through OnSendMessage.
<Collection("CrmDatabase")>
Public Class StartTests
    Private ReadOnly Db As CrmDatabaseFixture

    Public Sub New(db As CrmDatabaseFixture)
        Me.Db = db
        AddinFixture.ClearWatchedFolder()
    End Sub

    <Fact>
    Public Sub StartupRunsTimerInitIntoIntMAPI()
        Using f As New AddinFixture
            Assert.Same(f.Addin, AddinExpress.MSO.ADXAddinModule.CurrentInstance)
            Assert.False(f.Addin.Timer_Init.Enabled)
            f.Start()
            ' IntMAPI: the stores of the Inbox and Sent Items, the watched folder being watched.
            Assert.Equal(f.Folder(Olk.OlDefaultFolders.olFolderInbox).StoreID, AddinModule.s_StoreIDInbox)
            Assert.Equal(f.Folder(Olk.OlDefaultFolders.olFolderSentMail).StoreID, AddinModule.s_StoreIDSentItems)
            Assert.NotNull(f.Addin.m_objFolderWatcher)
            Assert.True(f.Addin.m_objFolderWatcher.EnableRaisingEvents)
            Assert.Equal(AddinFixture.WatchedFolder, f.Addin.m_objFolderWatcher.Path.TrimEnd("/"c))
        End Using
    End Sub

    <Fact>
    Public Sub ConfigurationRenamedIntoTheWatchedFolderIsLoaded()
        Using f As New AddinFixture
            f.Start()
            Dim channel = "privorio-start-" & Guid.NewGuid().ToString("N").Substring(0, 8)
            ' An empty MixedMode row does not stop the rows after it.
            AddinFixture.WriteConfiguration("MixedMode", "", "ConnectionString", Db.ConnectionString, "EmpID", "31", "EmailHandling", "OFF",
                                            "SupportID", "77", "IPCChannelName", channel, "IxreniaPath", "/nowhere/crm.exe")
            Assert.True(f.PumpUntil(Function() AddinModule.s_IPCChannelName = channel), "Configuration.xml was not loaded")
            Assert.Equal(31L, AddinModule.s_EmpID)
            Assert.Equal("JX77ID", AddinModule.s_TokenName)
            Assert.Equal("(JX77ID: [xxx])", AddinModule.s_TokenPlainText)
            Assert.Equal("/nowhere/crm.exe", AddinModule.s_IxreniaPath)
            Assert.Equal(Db.ConnectionString, AddinModule.s_ConnectionString)
            ' The IPC server is up, and its address is left in the watched folder for the CRM.
            Dim ipc As New DataSet
            ipc.ReadXml(Path.Combine(AddinFixture.WatchedFolder, "IPCChannel"))
            Assert.Equal("ipc://" & channel, ipc.Tables("IPC").Rows(0)("IPCChannelUri"))
            Assert.Contains(ConstantsIPC.WmSendFileMessage, f.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub SecurityOnMessageTurnsOutlookWarningsOff()
        Using f As New AddinFixture
            f.Start()
            f.Addin.SendMessage(ConstantsIPC.WmSendSecurityOn, IntPtr.Zero, IntPtr.Zero)
            Assert.True(f.PumpUntil(Function() f.Messages.Contains(ConstantsIPC.WmSendSecurityOn)))
            Assert.True(f.Addin.SecurityManager1.DisableOOMWarnings)
            f.Addin.SendMessage(ConstantsIPC.WmSendSecurityOff, IntPtr.Zero, IntPtr.Zero)
            Assert.True(f.PumpUntil(Function() f.Messages.Contains(ConstantsIPC.WmSendSecurityOff)))
            Assert.False(f.Addin.SecurityManager1.DisableOOMWarnings)
        End Using
    End Sub
End Class
