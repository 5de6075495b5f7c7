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
    ''' Message numbers sit above WM_USER so they avoid system messages; WM_MYMESSAGES6 is 2030.
    ''' </summary>
    Private Const WM_USER = 1024
    Const WM_MYMESSAGES6 = WM_USER + 1006
    ''' <summary>
    ''' WM_USER plus 1019 gives 2043, thirteen above WM_MYMESSAGES6.
    ''' </summary>
    Const WM_MYMESSAGES19 = WM_USER + 1019

    Dim m_Path As String = ""
    ''' <summary>
    ''' Starts as Nothing rather than an empty table, so code reading it must allow for no table
    ''' being set.
    ''' </summary>
    Dim m_DT As DataTable = Nothing
    Dim m_Owner As String = ""

    ''' <summary>
    ''' InitializeComponent creates the form's controls, so it must run before any code touches
    ''' them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
