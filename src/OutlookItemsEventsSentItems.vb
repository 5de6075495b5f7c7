Public Class OutlookItemsEventsSentItems
    Inherits AddinExpress.MSO.ADXOutlookItemsEvents

    Dim SentCount As Long = 0
    'security manager redefined message window
    Const WM_MYMESSAGES14 As Integer = &H400 + 1014

    'disable security manager redefined message window
    Const WM_MYMESSAGES15 As Integer = &H400 + 1015

    'AlertMessage
    Const WM_MYMESSAGES29 As Integer = &H400 + 1029

    Public Sub New(ByVal ADXModule As AddinExpress.MSO.ADXAddinModule)
        MyBase.New(ADXModule)
    End Sub
    'fix for Exchange 2003 security manager
    Private Sub HandleSecurityManager(ByVal EnableSecurity As Boolean)

        'Exchange 2007 recursive calls fix
        Dim Success As Boolean = False
        ' While a form named "frmSendEmail" is open, neither security manager message is sent.
        For Each frm As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms
            If frm.Name = "frmSendEmail" Then
                Success = True
                Exit For
            End If
        Next

        If Not Success Then
            If EnableSecurity Then
                AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES14, IntPtr.Zero, IntPtr.Zero)
            Else
                AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES15, IntPtr.Zero, IntPtr.Zero)
            End If
        End If

    End Sub

    Public Overrides Sub ProcessItemAdd(ByVal Item As Object)

        Try
            ' The alert is sent only while the data provider reports Ready; the added
            ' item itself is never inspected.
            If AddinModule.s_AddinDataProviderStatus = DataProviderStatus.Ready Then
                AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES29, IntPtr.Zero, IntPtr.Zero)
            End If

        Catch ex As Exception
            ' Errors are logged and not rethrown, so they do not leave the item event.
            AddinModule.MyDebug.HandleLogMsg("Error", "ProcessItemAdd", ex.Message)
        End Try

    End Sub

    Public Overrides Sub ProcessItemChange(ByVal Item As Object)
    End Sub

    Public Overrides Sub ProcessItemRemove()
    End Sub

End Class
