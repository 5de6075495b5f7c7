Imports PrivoRio.MDIParent
Imports PrivoRio.ModuleC
Imports System.Timers
Imports System.Resources
Imports System.Web
Imports System.Reflection.Assembly
Imports System.ServiceModel
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Interop
Imports SharedInterface
Imports System.Windows.Forms
Imports System.Net.Mail
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports PrivoRio.ModuleC.IxreNiaGlobalMEthods
Imports AddinExpress.OL



Partial Public Class frmAdvanced

    ''' <summary>
    ''' Elapsed seconds are the counter difference divided by the frequency, e.g. 30,000,000 ticks
    ''' at 10,000,000 per second is 3 seconds.
    ''' </summary>
    Public Declare Function QueryPerformanceCounter Lib "Kernel32" (ByRef X As Long) As Short
    Public Declare Function QueryPerformanceFrequency Lib "Kernel32" (ByRef X As Long) As Short

    ''' <summary>
    ''' Message numbers sit above WM_USER so they avoid system messages; WM_MYMESSAGES6 is 2030.
    ''' </summary>
    Private Const WM_USER = 1024
    Const WM_MYMESSAGES6 = WM_USER + 1006
    Const WM_MYMESSAGES10 = WM_USER + 1010
    Const WM_MYMESSAGES1 = WM_USER + 1001
    Const WM_MYMESSAGES19 = WM_USER + 1019

    Const WM_MYMESSAGES24 = WM_USER + 1024
    Const WM_MYMESSAGES27 = WM_USER + 1027
    Const WM_MYMESSAGES33 = WM_USER + 1033
    Dim m_Path As String = ""
    Dim m_DT As DataTable = Nothing
    Dim m_Owner As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
