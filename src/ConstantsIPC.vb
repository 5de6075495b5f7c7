''' <summary>
''' The add-in's window messages by name, as AddinModule_OnSendMessage switches on them. Each equals
''' the WM_MYMESSAGESn (WM_USER + 1000 + n) its senders use; 26 is unused.
''' </summary>
Public NotInheritable Class ConstantsIPC
    ''' <summary>
    ''' WM_USER is &amp;H400 (1024), the first message number Windows leaves free for private use,
    ''' and every constant here is an offset from it. For example, WMSendSetMessage is 1024 + 1001 =
    ''' 2025.
    ''' </summary>
    Private Const WM_USER As Integer = &H400

    Public Const WMSendSetMessage As Integer = WM_USER + 1001                   ' IPC HandleXML
    Public Const WmSendFileMessage As Integer = WM_USER + 1002                  ' watched folder rename
    Public Const WmSendMoveToJx As Integer = WM_USER + 1003
    Public Const WmSendMoveToJxClientCtx As Integer = WM_USER + 1004
    Public Const WmSendMoveToNewAction As Integer = WM_USER + 1005
    Public Const WmSendCheckOnline As Integer = WM_USER + 1006
    ''' <summary>
    ''' The numbers jump from 1006 to 1010, so 1007 to 1009 have no name here.
    ''' </summary>
    Public Const WmSendCheckEmail As Integer = WM_USER + 1010
    Public Const WmSendKillDraft As Integer = WM_USER + 1011
    Public Const WmSendCheckDb As Integer = WM_USER + 1012
    Public Const WmSendCheckGlobalEmail As Integer = WM_USER + 1013
    ''' <summary>
    ''' SecurityOn and SecurityOff are sent as a pair. JXMail.HandleSecurityManager sends 1014
    ''' before Outlook or Word object model work and 1015 afterwards, including on its error paths.
    ''' </summary>
    Public Const WmSendSecurityOn As Integer = WM_USER + 1014
    Public Const WmSendSecurityOff As Integer = WM_USER + 1015
    Public Const WmSendDeleteDraft As Integer = WM_USER + 1016
    Public Const WmSendSyncUpdates As Integer = WM_USER + 1017
    Public Const WmSendPingOutlookForOpen As Integer = WM_USER + 1018
    Public Const WmSendMessageStart As Integer = WM_USER + 1019
    Public Const WmSendStopTimerEssentialSubscribe As Integer = WM_USER + 1020
    Public Const WmSendStartTimerEssentialSubscribe As Integer = WM_USER + 1021
    Public Const WmSendInitDuplexSyncProxy As Integer = WM_USER + 1022
    Public Const WmSendLoadEmailTemplateFromFileWatcher As Integer = WM_USER + 1023
    Public Const WmSendCheckLoopEmail As Integer = WM_USER + 1024
    Public Const WmSendUploadLoop As Integer = WM_USER + 1025
    Public Const WmSendFixNullEmails As Integer = WM_USER + 1027
    Public Const WmSendCheckDuplexSyncProxy As Integer = WM_USER + 1028
    Public Const WMSendStartIntMAPIBgwSentTimer As Integer = WM_USER + 1029
    Public Const WmSendStartAuthorization As Integer = WM_USER + 1030
    Public Const WmSendAuthComplete As Integer = WM_USER + 1031
    Public Const WmSetInitImportCount As Integer = WM_USER + 1032
    Public Const WmSendClearUserProperties As Integer = WM_USER + 1033
    ''' <summary>
    ''' This is the highest message here: 1024 + 1034 = 2058.
    ''' </summary>
    Public Const WmSendBgwSyncStreamSyncReply As Integer = WM_USER + 1034
End Class
