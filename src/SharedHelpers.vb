' Holds shared helpers for the add-in: one installs a process-wide certificate check for outgoing
' secure connections, and one opens help for a named form. FormHelp builds a help address from the
' HelpURL setting. It then either hands the address to the browser or shows it in one shared help
' window, which is created on first use and reused after that.
Imports SharedInterface
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Data.SqlServerCe

Public Class SSLValidator

    Public Sub New()
        ' Replaces the global callback for every later HTTPS request in the process; a certificate
        ' is accepted only when the policy check reports no errors.
        System.Net.ServicePointManager.ServerCertificateValidationCallback = Function(s As Object, certificate As X509Certificate, chain As X509Chain, sslPolicyErrors As SslPolicyErrors) sslPolicyErrors = SslPolicyErrors.None
    End Sub

End Class

Public Class WCFParams

End Class

Public Class FormHelp

    ''' <summary>
    ''' Constructing the object shows help at once; the instance keeps no state.
    ''' </summary>
    Public Sub New(ByVal FormName As String)
        ShowHelp(FormName)
    End Sub
    Public Sub ShowHelp(ByVal FormName As String)
        Try
            Dim helpItemUrl As String = String.Empty
            ' Any provider other than "ixrenia" (any letter case) gets the same hosted page,
            ' whatever FormName is. Every help address starts at the HelpURL setting.
            If AddinModule.s_IOutlookDataProvider.GetProviderName.ToLower <> "ixrenia" Then
                helpItemUrl = AddinModule.GetConfigValue("HelpURL") & "Default.htm#CloudEmailCalendar.htm"
                Helpers.LaunchBrowser(helpItemUrl)
            Else
                ' FormName is URL-encoded so characters such as spaces or ampersands cannot break
                ' the query string.
                helpItemUrl = AddinModule.GetConfigValue("HelpURL") & "default.aspx?FormName=" & System.Web.HttpUtility.UrlEncode(FormName)
                ' This exact name swaps the page for a fixed video file; because the name contains
                ' "video", the branch below opens it in the browser.
                If FormName = "Outlook.EmailHandlingVideo" Then
                    helpItemUrl = AddinModule.GetConfigValue("HelpURL") & "Videos/Email%20Handling%20Set%20Up.wmv"
                End If
                If helpItemUrl <> "" Then
                    ' The match ignores letter case, so any form name containing "video" goes to
                    ' the external browser instead of the help window.
                    If FormName.ToLower.Contains("video") Then
                        Helpers.LaunchBrowser(helpItemUrl)
                    Else
                        ' The window lives in SingletonForms; later calls load the new address
                        ' into it and set it back to Normal if it was minimized or maximized,
                        ' instead of opening a second window.
                        If SingletonForms.frmHelp Is Nothing Then
                            SingletonForms.frmHelp = New frmHelp()
                            SingletonForms.frmHelp.URL = helpItemUrl
                        Else
                            SingletonForms.frmHelp.LoadURL(helpItemUrl)
                            If SingletonForms.frmHelp.WindowState <> System.Windows.Forms.FormWindowState.Normal Then
                                SingletonForms.frmHelp.WindowState = System.Windows.Forms.FormWindowState.Normal
                            End If
                        End If
                        SingletonForms.frmHelp.Show()
                        SingletonForms.frmHelp.Focus()
                    End If
                End If
            End If
        Catch sysex As System.Exception
        End Try
    End Sub
End Class
