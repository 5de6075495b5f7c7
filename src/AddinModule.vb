' Declares the fields of an Outlook add-in module built on Add-in Express, with no method bodies.
' It holds the designer-managed components whose events the partial class can handle: application
' events, forms manager, task pane, timers, background workers, a file system watcher and a
' security manager. It also declares a block of private window-message identifiers and Win32
' declarations for finding, restoring and foregrounding windows. Its many Shared fields form one
' process-wide set of settings, flags and counters, readable from any code in the add-in without
' an instance of the module.
#Region "Namespaces"
Imports System.Runtime.InteropServices
Imports AddinExpress.MSO
Imports AddinExpress.OL

#End Region

''' <summary>
'''   Add-in Express Outlook Add-in Module
''' </summary>
<Guid("C8B7A75E-DCC9-4C51-9388-95D5FB596BED")>
<ProgId("PrivoRio.AddinModule")>
<Security.Permissions.PermissionSet(Security.Permissions.SecurityAction.Demand, Name:="FullTrust")>
Partial Public Class AddinModule
    Inherits ADXAddinModule

    ''' <summary>
    ''' A WithEvents field rebinds its Handles-clause handlers on every assignment: setting one of
    ''' these to a new object detaches the handlers from the old instance and attaches them to the
    ''' new one, and setting it to Nothing detaches them.
    ''' </summary>
    Friend WithEvents adxOutlookEvents As ADXOutlookAppEvents
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents AdxOlFormsManager1 As ADXOlFormsManager
    Friend WithEvents AdxOlFormsCollectionItem1 As ADXOlFormsCollectionItem
    Friend WithEvents AdxBuiltInControl1 As ADXBuiltInControl
    Private WithEvents _syncObj As Outlook.SyncObject
    ''' <summary>
    ''' Public, unlike the other components, so code outside the class can reach it.
    ''' FileSystemWatcher raises its events on a thread-pool thread unless its SynchronizingObject
    ''' is set, so handlers may not run on the Outlook UI thread.
    ''' </summary>
    Public WithEvents m_objFolderWatcher As System.IO.FileSystemWatcher
    Friend WithEvents AdxOlFormsCollectionItem3 As ADXOlFormsCollectionItem
    ''' <summary>
    ''' Windows Forms timers tick through the UI thread's message loop, so their handlers run on
    ''' that thread and do not overlap one another; a long tick delays the ones after it.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents AdxOlFormsCollectionItem4 As ADXOlFormsCollectionItem
    Friend WithEvents AdxOlFormsCollectionItem2 As ADXOlFormsCollectionItem
    Friend WithEvents AdxTaskPane1 As ADXTaskPane
    Friend WithEvents TimerGlobalEmail As System.Windows.Forms.Timer
    Friend WithEvents TimerOutlookNewEmailEvent As System.Windows.Forms.Timer
    Friend WithEvents SecurityManager1 As AddinExpress.Outlook.SecurityManager
    Friend WithEvents TimerEssentialsSubscribe As System.Windows.Forms.Timer
    Friend WithEvents Timer_Init As System.Windows.Forms.Timer
    Friend WithEvents SentItemsTimer As System.Windows.Forms.Timer
    Friend WithEvents HandleEmailTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' A BackgroundWorker runs DoWork on a thread-pool thread. ProgressChanged and
    ''' RunWorkerCompleted are posted back to the synchronization context that was current when
    ''' RunWorkerAsync was called.
    ''' </summary>
    Friend WithEvents bgwStreamEmail As System.ComponentModel.BackgroundWorker
    Friend WithEvents TimerOutlookSentItemsEvent As System.Windows.Forms.Timer
    Friend WithEvents bgwEmailHandling As System.ComponentModel.BackgroundWorker
    Friend WithEvents bgwStartup As System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' The container the designer adds components to, so that disposing it disposes them together.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' A SortedList keeps its entries ordered by key, and Add throws if a key is already present.
    ''' </summary>
    Private registeredFiles As System.Collections.SortedList

#Region "Features"

    ''' <summary>
    ''' WM_USER (&amp;H400 = 1024) starts the range of message numbers free for private use. The
    ''' custom messages below therefore run from 1024 + 1001 = 2025 up to 1024 + 1034 = 2058, well
    ''' inside that range, which ends at &amp;H7FFF.
    ''' </summary>
    Private Const WM_USER As Integer = &H400
    Private Const WM_MYMESSAGES1 As Integer = WM_USER + 1001
    Private Const WM_MYMESSAGES2 As Integer = WM_USER + 1002
    Private Const WM_MYMESSAGES3 As Integer = WM_USER + 1003
    Private Const WM_MYMESSAGES4 As Integer = WM_USER + 1004
    Private Const WM_MYMESSAGES5 As Integer = WM_USER + 1005
    Private Const WM_MYMESSAGES6 As Integer = WM_USER + 1006
    Private Const WM_MYMESSAGES7 As Integer = WM_USER + 1007
    Private Const WM_MYMESSAGES8 As Integer = WM_USER + 1008
    Private Const WM_MYMESSAGES9 As Integer = WM_USER + 1009
    Private Const WM_MYMESSAGES10 As Integer = WM_USER + 1010
    Private Const WM_MYMESSAGES11 As Integer = WM_USER + 1011
    Private Const WM_MYMESSAGES12 As Integer = WM_USER + 1012
    Private Const WM_MYMESSAGES13 As Integer = WM_USER + 1013
    Private Const WM_MYMESSAGES14 As Integer = WM_USER + 1014
    Private Const WM_MYMESSAGES15 As Integer = WM_USER + 1015
    Private Const WM_MYMESSAGES16 As Integer = WM_USER + 1016
    Private Const WM_MYMESSAGES17 As Integer = WM_USER + 1017
    Private Const WM_MYMESSAGES18 As Integer = WM_USER + 1018
    Private Const WM_MYMESSAGES19 As Integer = WM_USER + 1019
    Private Const WM_MYMESSAGES20 As Integer = WM_USER + 1020
    Private Const WM_MYMESSAGES21 As Integer = WM_USER + 1021
    Private Const WM_MYMESSAGES22 As Integer = WM_USER + 1022
    Private Const WM_MYMESSAGES23 As Integer = WM_USER + 1023
    Private Const WM_MYMESSAGES24 As Integer = WM_USER + 1024
    Private Const WM_MYMESSAGES25 As Integer = WM_USER + 1025
    Private Const WM_MYMESSAGES26 As Integer = WM_USER + 1026
    Private Const WM_MYMESSAGES27 As Integer = WM_USER + 1027
    Private Const WM_MYMESSAGES28 As Integer = WM_USER + 1028
    Private Const WM_MYMESSAGES29 As Integer = WM_USER + 1029
    Private Const WM_MYMESSAGES30 As Integer = WM_USER + 1030
    Private Const WM_MYMESSAGES31 As Integer = WM_USER + 1031
    Private Const WM_MYMESSAGES32 As Integer = WM_USER + 1032
    Private Const WM_MYMESSAGES33 As Integer = WM_USER + 1033
    Private Const WM_MYMESSAGES34 As Integer = WM_USER + 1034

#End Region



#Region "DLL Imports"

    ''' <summary>
    ''' These values are passed to SetWindowPos: -1 places a window above all non-topmost windows,
    ''' and -2 places it just below them. FLAGS = &amp;H2 Or &amp;H1 = 3, which keeps the window's
    ''' current position and size.
    ''' </summary>
    Private Const HWND_TOPMOST As Integer = -1
    Private Const HWND_NOTOPMOST As Integer = -2
    Private Const SWP_NOMOVE As Integer = &H2
    Private Const SWP_NOSIZE As Integer = &H1
    Private Const SWP_NOACTIVATE As Integer = &H10
    Private Const SWP_SHOWWINDOW As Integer = &H40
    Private Const FLAGS As Integer = SWP_NOMOVE Or SWP_NOSIZE
    ''' <summary>
    ''' Standard message numbers: BM_SETSTATE is &amp;HF3, WM_LBUTTONDOWN is &amp;H201 and
    ''' WM_LBUTTONUP is &amp;H202.
    ''' </summary>
    Private Const BM_SETSTATE As Integer = 243
    Private Const WM_LBUTTONUP As Integer = 514
    Private Const WM_LBUTTONDOWN As Integer = 513
    Private Const MAPI_UP_TAG As UInteger = 32946UI

#End Region

#Region "Declarations"
    ''' <summary>
    ''' Returns the handle of the window that currently has keyboard focus in the foreground.
    ''' </summary>
    Private Declare Function GetForegroundWindow Lib "user32" () As Integer

    ''' <summary>
    ''' Windows only lets certain processes take the foreground, so this call can return False.
    ''' SetLastError lets Marshal.GetLastWin32Error read the failure code afterwards.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SetForegroundWindow", CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.StdCall)>
    Public Shared Function SetForegroundWindow(ByVal handle As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' nCmd takes one of the SW_ values declared further down.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="ShowWindow", CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.StdCall)>
    Private Shared Function ShowWindow(ByVal handle As IntPtr, ByVal nCmd As Integer) As Boolean
    End Function

    'Test if the window is minimized 
    <DllImport("user32.dll", EntryPoint:="IsIconic", CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.StdCall)>
    Private Shared Function IsIconic(ByVal hWnd As IntPtr) As Boolean
    End Function

    'Test if the window is maximized
    <DllImport("user32.dll", EntryPoint:="IsZoomed", CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.StdCall)>
    Private Shared Function IsZoomed(ByVal hWnd As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Joins or splits the input state of two threads. While they are attached, they share focus
    ''' and foreground state, so each attach with fAttach True needs a later call with fAttach False
    ''' to undo it.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="AttachThreadInput")>
    Private Shared Function AttachThreadInput(ByVal idAttach As UInteger,
                                              ByVal idAttachTo As UInteger,
                                              ByVal fAttach As Boolean) As Boolean
    End Function

    ''' <summary>
    ''' Returns the id of the thread that created the window and writes the owning process id into
    ''' lpdwProcessId.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetWindowThreadProcessId", SetLastError:=True)>
    Private Shared Function GetWindowThreadProcessId(ByVal hwnd As IntPtr,
                                                     ByRef lpdwProcessId As Integer) As Integer
    End Function

    ''' <summary>
    ''' Posts the show request to the window's own thread and returns without waiting, so a window
    ''' whose thread is not responding does not block the caller.
    ''' </summary>
    Public Declare Auto Function ShowWindowAsync Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Integer

    ''' <summary>
    ''' Passing Nothing for either argument matches any class or any title. The call returns
    ''' IntPtr.Zero when no top-level window matches.
    ''' </summary>
    Public Declare Auto Function FindWindow Lib "user32.dll" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr

    <DllImport("user32.dll", EntryPoint:="BringWindowToTop", SetLastError:=True)>
    Public Shared Function BringWindowToTop(ByVal hwnd As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' GW_ values select a related window for GetWindow. SW_RESTORE (9) returns a minimized or
    ''' maximized window to its normal size and place, and SW_SHOWNORMAL (1) also activates it.
    ''' </summary>
    Public Const GW_HWNDPREV As Integer = 3
    Private Const SW_SHOW = 5
    Private Const SW_RESTORE = 9
    Private Const SW_SHOWNORMAL = 1
    Const GW_HWNDFIRST = 0


    ''' <summary>
    ''' Shared fields exist once per application domain, not once per module instance, so every
    ''' reader sees the latest value written by any thread.
    ''' </summary>
    Public Shared bgwStreamEmail_Total As Long = 0

    Public Shared bgwStreamEmail_Running As Boolean = False

    ''' <summary>
    ''' Created when the type initializes, so it is never Nothing. List(Of T) is not safe for
    ''' concurrent writes from several threads.
    ''' </summary>
    Public Shared startupFileList As New List(Of String)


    Public Shared s_EmailHTMLBody As String = ""
    ''' <summary>
    ''' Held as text rather than a number, so "0" is the starting value.
    ''' </summary>
    Public Shared s_CalendarDefaultActionTemplateID As String = "0"
    Public Shared s_CurrentFolderFullName As String = ""
    Public Shared s_Calendar_Action_ClientID As Long = 0
    Public Shared s_CanDeleteActions As Boolean = True
    Public Shared True_Add_In As Boolean = False

    Public Shared MyDebug As New Debug
    Private objOutlookEvents As OutlookItemEventsInspector
    Private objSentItemsEvent As OutlookItemsEventsSentItems
    Private objInboxEvent As OutlookItemsEventsInbox
    Private objContactEvents As OutlookItemsEventsContacts
    Private objDeletedItemsEvent As OutlookItemsEventsDeletedItems
    Public Shared s_CurrentUserAddress As String = ""
    Public Shared s_ContactFolderID As String = ""
    Public Shared s_ContactFolderStoreID As String = ""
    Public Shared s_InsertToken As String = ""
    ''' <summary>
    ''' These switches are text values such as "OFF" or "NO" rather than Booleans, so they are
    ''' compared by string content.
    ''' </summary>
    Public Shared s_ContactSyncOption As String = "OFF"
    Public Shared s_EmailTemplateID As Long = 0
    Public Shared s_Log As String = ""
    Public Shared s_Debug As String = "NO"
    Public Shared s_FolderWatcherName As String = ""
    Public Shared s_CommonFolder As String = ""
    Public Shared s_FolderCloudSaveName As String = ""
    Public Shared s_FolderLastTS As String = ""
    Public Shared s_ConnectionString As String = ""
    Public Shared s_EmpID As Long = 0
    Public Shared s_EmailHandling As String = "OFF"
    Public Shared s_EmailHandlingSent As String = ""
    Public Shared s_EmailHandlingInbox As String = ""
    Public Shared s_ClientActionID As Long = 0
    Public Shared s_StoreIDSentItems As String = ""
    Public Shared s_StoreIDInbox As String = ""
    Public Shared s_TokenText As String = ""
    Public Shared s_TokenName As String = "Ixrenia ActionID"
    Public Shared s_SupportID As String = ""
    Public Shared s_TokenLookFor As String = ""
    Public Shared s_TokenPlainText As String = ""
    Public Shared s_IPCChannelName As String = ""
    Public Shared s_IPCXMLString As String = ""
    Public Shared s_ItIsMe As Boolean = False
    Public Shared s_CurrentFolderName As String = ""
    Public Shared s_SaveEmailsToBlob As String = "NO"
    Public Shared s_IxreniaPath As String = ""
    Public Shared s_SaveEmailMessageStorePath As String = ""
    Public Shared s_SelectedEmailHTML As String = ""
    Public Shared s_SelectedEmailText As String = ""
    Public Shared s_SelectedEmailEntryID As String = ""
    Public Shared s_SelectedEmailInfo As String = ""

    Public Shared s_ClientIDManual As Long = 0
    Public Shared s_RecheckConnectionString As Boolean = False
    Public Shared s_JXEmailIDName As String = "JXEmailID"
    Public Shared s_MAPINewEmail As Boolean = False
    Public Shared s_UseSenderEmailAddress As Boolean = False
    Public Shared s_SaveEmbeddedAttachments As Boolean = True
    Public Shared s_UseAttachmentHiddenFlag As Boolean = False
    Public Shared s_HideCalendarExplorer As Boolean = False
    Public Shared s_SentItemsEventHanled As Boolean = False
    ''' <summary>
    ''' Starts at Date.MaxValue, so until it is assigned it compares later than any real time.
    ''' </summary>
    Public Shared s_SentItemsEventHanledTime As DateTime = Date.MaxValue
    Public Shared s_DBConnectState As Boolean = False
    Public Shared s_DebugMAPIEvents As Boolean = False
    ''' <summary>
    ''' Starts at Date.MinValue, so until it is assigned it compares earlier than any real time.
    ''' </summary>
    Public Shared s_LastEmailCheck As DateTime = Date.MinValue
    Public Shared s_EmailMergeRunning As Boolean = False
    Public Shared s_CurrentFolderID As String = ""

    Public Shared s_DraftEmailEntryID As String = ""
    Public Shared s_ContactSyncOptionValue As Integer = 0

    Public Shared s_ExchangeCachedModeOff As Boolean = False

    Public Shared s_CalendarFolderName As String = ""

    Public Shared s_GlobalEmailSubject As String = ""

    Public Shared s_GlobalEmailSentFolderID As String = ""

    Public Shared s_GlobalEmailCount As Long = 0

    Public Shared s_GlobalEmailCountProcessed As Long = 0

    Public Shared s_GlobalEmailCountSent As Long = 0

    Public Shared s_MAPINewEmailEventIsOff As Boolean = False

    Public Shared s_AbortContactImportToOL As Boolean = False

    ''' <summary>
    ''' Nothing until some code assigns a provider, so every reader must check for Nothing first.
    ''' </summary>
    Public Shared s_IOutlookDataProvider As IOutlookDataProvider = Nothing

    Public Shared s_SaveClientDocPath As String = ""

    ''' <summary>
    ''' A text default, "2003", kept until it is overwritten.
    ''' </summary>
    Public Shared s_OutlookVersionYear As String = "2003"

    Public Shared s_WCFEndpoint As String = ""
    Public Shared s_WCFDuplexEndpoint As String = ""

    Public Shared s_UrlBase As String = ""
    Public Shared LoopTestAddress As String = ""
    Public Shared LoopTestSubject As String = ""
    Public Shared LoopTestAddAttachment As Boolean = False
    Public Shared s_WCFAuthError As Boolean = False
    ''' <summary>
    ''' Starts in the Waiting state until some code sets another status.
    ''' </summary>
    Public Shared s_AddinDataProviderStatus As DataProviderStatus = DataProviderStatus.Waiting


    ''' <summary>
    ''' False until set; any code that reads it sees initialization as incomplete before then.
    ''' </summary>
    Public Shared s_InitIsComplete As Boolean = False

    Public Shared s_RunningInTS As Boolean = False

    Public Shared s_CurrentActionID As Long = 0

    Public Shared Is64BitOutlook As Boolean = False

    Public Shared s_SkipExpSelectionChange As Boolean = False

    Public Shared IxreniaPID As Integer = 0

    Public Shared CurrentJXEmailID As Long = 0
    Public Shared oIntManReadRunning As Boolean = False

    Public Shared frmImportRunning As Boolean = False
    Public Shared s_EmailStorageSpaceMessageShown As Boolean = False

    Private Const JXMessageImUp As String = "JxADDINUP"
    Private Const JXMessageImDown As String = "JxADDINDOWN"
    ''' <summary>
    ''' Fields that hold Outlook COM objects keep the underlying Outlook objects alive until the
    ''' references are released or collected.
    ''' </summary>
    Private olMAPIFolder As Outlook.MAPIFolder
    Private olMailItem As Outlook._MailItem
    Private olContactItem As Outlook._ContactItem
    Private olAppointmentItem As Outlook._AppointmentItem
    Private olExplorer As Outlook._Explorer
    Private userProperty As Outlook.UserProperty
    Private userProperties As Outlook.UserProperties
    Private olNameSpace As Outlook._NameSpace
    ''' <summary>
    ''' In WCF, an InstanceContext wraps the callback object that a duplex channel calls back into.
    ''' </summary>
    Private oDuplexClient As System.ServiceModel.InstanceContext
    Private frmImport As Progress



#End Region

    Private OutlookIns As Outlook._Inspector

    Private sessionObj As Outlook._NameSpace

End Class
