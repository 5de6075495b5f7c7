''' <summary>
''' Responds to contacts being added or changed in a watched Outlook folder by passing each
''' ContactItem to HandleContacts.HandleContactJX. Nothing is handled while a form named "Progress"
''' is open. Around each handling call, the add-in module is sent one window message before and
''' another after. The second message sits in a Finally block, so it is sent even if handling
''' throws. Exceptions are logged rather than rethrown, and removals are ignored.
''' </summary>
Public Class OutlookItemsEventsContacts
    Inherits AddinExpress.MSO.ADXOutlookItemsEvents

    'security manager redefined message window
    Const WM_MYMESSAGES14 As Integer = &H400 + 1014

    'disable security manager redefined message window
    Const WM_MYMESSAGES15 As Integer = &H400 + 1015

    Public Sub New(ByVal ADXModule As AddinExpress.MSO.ADXAddinModule)
        MyBase.New(ADXModule)
    End Sub

    'Exchange 2007 recursive calls fix
    Private Function IsFrmImportRunning() As Boolean
        Dim Success As Boolean = False
        ' Matches on the form's Name, not its type, so any open form named "Progress" makes both
        ' handlers skip the item.
        For Each frm As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms
            If frm.Name = "Progress" Then
                Success = True
                Exit For
            End If
        Next
        Return Success
    End Function

    'fix for Exchange 2003 security manager
    Private Sub HandleSecurityManager(ByVal EnableSecurity As Boolean)
        If EnableSecurity Then
            ' SendMessage waits until the module's window has processed the message, so the first
            ' message is handled before contact handling begins.
            AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES14, IntPtr.Zero, IntPtr.Zero)
        Else
            AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES15, IntPtr.Zero, IntPtr.Zero)
        End If
    End Sub

    Delegate Sub UpdateStatus(PercentDone As Integer, [Status] As String)


    Public Overrides Sub ProcessItemAdd(ByVal Item As Object)

        Dim Success As Boolean = False

        'Exchange 2007 recursive calls fix
        Success = IsFrmImportRunning()


        Try
            If Not Success Then
                If TypeOf Item Is Outlook.ContactItem Then
                    HandleSecurityManager(True)
                    Try
                        Dim h As New HandleContacts
                        h.HandleContactJX(Item, False)
                    Finally
                        HandleSecurityManager(False)
                    End Try
                End If
            End If
        Catch ex As System.Exception
            ' Only ex.Message is logged, so the stack trace is lost.
            AddinModule.MyDebug.HandleLogMsg("Error", "ProcessItemAdd", ex.Message)

        End Try
     

    End Sub

    Public Overrides Sub ProcessItemChange(ByVal Item As Object)

        Try
            'Exchange 2007 recursive calls fix
            Dim Success As Boolean = False
            Success = IsFrmImportRunning()
            If Not Success Then
                ' Unlike ProcessItemAdd, both messages are sent for every changed item, even
                ' non-contacts, because the type check comes after this call.
                HandleSecurityManager(True)

                Try
                    If TypeOf Item Is Outlook.ContactItem Then
                        Dim h As New HandleContacts
                        h.HandleContactJX(Item, False)
                    End If
                Finally
                    HandleSecurityManager(False)
                End Try
            End If

        Catch ex As System.Exception
            AddinModule.MyDebug.HandleLogMsg("Error", "ProcessItemChange", ex.Message)

        End Try

    End Sub

    Public Overrides Sub ProcessItemRemove()

    End Sub
End Class
