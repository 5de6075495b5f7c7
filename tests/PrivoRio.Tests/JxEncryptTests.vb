''' <summary>
''' Checks an Encrypt and Decrypt round trip with a salt: the same salt restores the text, while
''' another salt yields an empty string.
''' </summary>
Public Class JxEncryptTests
    <Fact>
    Public Sub EncryptDecryptRoundTripNeedsTheSameSalt()
        Dim stored As String = PrivoRio.JxEncrypt.Encrypt("s3cret pass", "user@firm.test")
        Assert.NotEqual("s3cret pass", stored)
        Assert.Equal("s3cret pass", PrivoRio.JxEncrypt.Decrypt(stored, "user@firm.test"))
        Assert.Equal(String.Empty, PrivoRio.JxEncrypt.Decrypt(stored, "other@firm.test"))
    End Sub
End Class
