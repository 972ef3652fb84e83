Imports Eltelix.Web.Content.Common
Imports Eltelix.Web.Content.Common.Encryption
Imports Xunit

Public Class Library008Tests
    <Fact>
    Public Sub EncryptorRoundTripsPaymentValues()
        Dim encrypted = Encryptor.Encrypt192("4111111111111111")
        Assert.NotEqual("4111111111111111", encrypted)
        Assert.Equal("4111111111111111", Encryptor.Decrypt192(encrypted))
    End Sub
End Class
