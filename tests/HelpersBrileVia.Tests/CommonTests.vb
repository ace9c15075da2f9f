Imports HelpersBrileVia
Imports Xunit

Public Class CommonTests

    <Fact>
    Public Sub BlowFish_MatchesPublishedVector_AndRoundTrips()
        ' published test vector: key and plain text all zero bytes
        Dim zeroKey As New String(ChrW(0), 8)
        Assert.Equal("4EF997456198DD78", BitConverter.ToString(Crypt.BlowFish.Encrypt(New Byte(7) {}, zeroKey)).Replace("-", ""))

        Dim plain As Byte() = System.Text.Encoding.UTF8.GetBytes("licence data 16b")
        Dim cipher As Byte() = Crypt.BlowFish.Encrypt(CType(plain.Clone(), Byte()), "salt key")
        Assert.NotEqual(plain, cipher)
        Assert.Equal(plain, Crypt.BlowFish.Decrypt(cipher, "salt key"))
    End Sub
End Class
