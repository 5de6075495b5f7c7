Imports Microsoft.Win32

''' <summary>
''' The mail account Outlook sends new mail from by default in the current profile, read from the
''' profile's account settings in the registry (Outlook 2007 and 2010 keep profiles under Windows
''' Messaging Subsystem, later versions under the version's own Outlook key). Both names stay ""
''' when the profile or its default account cannot be found.
''' </summary>
Public Class EmailAccounts

    Private Const AccountsKey As String = "9375CFF0413111d3B88A00104B2A6676"
    Private Const DefaultAccountValue As String = "{ED475418-B0D6-11D2-8C3B-00104B2A6676}"

    ''' <summary>The default account's e-mail address.</summary>
    Public DefaultEmail As String = ""
    ''' <summary>The default account's display name, as Outlook's Account.DisplayName shows it.</summary>
    Public DefaultAccount As String = ""

    Public Sub New(ByVal OutlookVersion As String)
        Dim ProfilesKey As RegistryKey = Nothing
        Dim OutlookKey As RegistryKey = Nothing
        Dim Accounts As RegistryKey = Nothing
        Dim Account As RegistryKey = Nothing
        Try
            Dim Major As String = OutlookVersion.Split("."c)(0)
            Dim ProfilesPath As String
            If Val(Major) >= 15 Then
                ProfilesPath = "Software\Microsoft\Office\" & Major & ".0\Outlook\Profiles"
            Else
                ProfilesPath = "Software\Microsoft\Windows NT\CurrentVersion\Windows Messaging Subsystem\Profiles"
            End If
            ProfilesKey = Registry.CurrentUser.OpenSubKey(ProfilesPath)
            If ProfilesKey Is Nothing Then Exit Sub

            Dim ProfileName As String = CStr(ProfilesKey.GetValue("DefaultProfile", ""))
            If ProfileName = "" Then
                OutlookKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\" & Major & ".0\Outlook")
                If OutlookKey IsNot Nothing Then ProfileName = CStr(OutlookKey.GetValue("DefaultProfile", ""))
            End If
            If ProfileName = "" Then Exit Sub

            Accounts = ProfilesKey.OpenSubKey(ProfileName & "\" & AccountsKey)
            If Accounts Is Nothing Then Exit Sub

            ' The default account is named by its subkey number, kept as a 4-byte value.
            Dim DefaultID As Byte() = TryCast(Accounts.GetValue(DefaultAccountValue), Byte())
            If DefaultID Is Nothing OrElse DefaultID.Length < 4 Then Exit Sub
            Account = Accounts.OpenSubKey(BitConverter.ToInt32(DefaultID, 0).ToString("x8"))
            If Account Is Nothing Then Exit Sub

            DefaultAccount = AccountText(Account.GetValue("Account Name"))
            DefaultEmail = AccountText(Account.GetValue("Email"))
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("ERROR", "EmailAccounts", ex.Message & vbCrLf & ex.StackTrace)
        Finally
            If Account IsNot Nothing Then Account.Close()
            If Accounts IsNot Nothing Then Accounts.Close()
            If ProfilesKey IsNot Nothing Then ProfilesKey.Close()
            If OutlookKey IsNot Nothing Then OutlookKey.Close()
        End Try
    End Sub

    ''' <summary>Account values are Unicode text stored as bytes, ending in a null.</summary>
    Private Function AccountText(ByVal Value As Object) As String
        Dim Bytes As Byte() = TryCast(Value, Byte())
        If Bytes Is Nothing Then Return CStr(If(Value, ""))
        Return System.Text.Encoding.Unicode.GetString(Bytes).TrimEnd(Chr(0))
    End Function
End Class
