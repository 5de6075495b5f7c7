' Encrypts and decrypts strings with Windows DPAPI through ProtectedData, using the salt's bytes
' as entropy and Base64 for the stored text. Both directions read the protection scope from
' GetScope, so a value only decrypts under the same scope, salt and machine or user. Decrypt
' returns an empty string on any failure.
Imports System.Configuration
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text

Friend Module JxEncrypt
    Public Function Encrypt(ByVal str As String, ByVal salt As String) As String
        ' UTF-16 bytes, which Decrypt decodes with the same encoding.
        Dim data As Byte() = Encoding.Unicode.GetBytes(str)
        Dim bytesalt As Byte() = Helpers.GetBytes(salt)

        ' Note: if entropy is specified then it must also be passed to ProtectedData.Unprotect() to decrypt the data
        Return Convert.ToBase64String(ProtectedData.Protect(data, bytesalt, GetScope))
    End Function

    Public Function Decrypt(ByVal str As String, ByVal salt As String) As String
        Dim strreturn As String = String.Empty

        Try
            Dim data As Byte() = Convert.FromBase64String(str)
            Dim bytesalt As Byte() = Helpers.GetBytes(salt)

            ' Throws on mismatched entropy, scope or account. The catch swallows it, so an empty
            ' string comes back.
            Dim decrypted As Byte() = ProtectedData.Unprotect(data, bytesalt, GetScope)

            strreturn = Encoding.Unicode.GetString(decrypted)
        Catch ex As Exception

        End Try

        Return strreturn
    End Function

    Private ReadOnly Property GetScope() As DataProtectionScope 'Note: Encrypt & Decrypt must match!
        Get
            Dim scope As DataProtectionScope = DataProtectionScope.LocalMachine

            'See if we want to force CurrentUser
            Try
                ' Reads the executing assembly's own config file. If the key is missing, Settings
                ' returns Nothing and the access throws, leaving LocalMachine.
                Dim fcd As String = ConfigurationManager.OpenExeConfiguration(New Uri(Assembly.GetExecutingAssembly().CodeBase).LocalPath).AppSettings.Settings("MachineDataProtectionScope").Value
                ' For example, "False" or "f" selects CurrentUser, while "True" keeps
                ' LocalMachine.
                If Not String.IsNullOrEmpty(fcd) AndAlso fcd.ToUpper.StartsWith("F") Then
                    scope = DataProtectionScope.CurrentUser
                End If
            Catch ex As Exception
                'do nothing
            End Try

            Return scope
        End Get
    End Property
End Module
