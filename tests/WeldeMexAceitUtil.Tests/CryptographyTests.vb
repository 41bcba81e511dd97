Imports System.Text
Imports WeldeMex.Aceit.Util.Cryptography
Imports WeldeMex.Aceit.Util.Xml
Imports Xunit

Public Class CryptographyTests

    Private Shared ReadOnly Plain As Byte() = Encoding.UTF8.GetBytes("cost estimate 2024")

    <Fact>
    Public Sub RijndaelKeyRoundTripsThroughItsXml()
        Dim key As New RijndaelKey()
        Dim cipher As Byte() = key.Encrypt(Plain)
        Assert.NotEqual(Plain, cipher)
        Dim reloaded As KeyBase = KeyBase.KeyFactory("k", Date.Now, key.ToXmlString())
        Assert.IsType(Of RijndaelKey)(reloaded)
        Assert.Equal(Plain, reloaded.Decrypt(cipher))
    End Sub

    <Fact>
    Public Sub RsaKeyEncryptsSignsAndItsPublicHalfOnlyVerifies()
        Dim key As New RsaKeyPair("rsa", 1024)
        Assert.Equal(Plain, key.Decrypt(key.Encrypt(Plain)))
        Dim hash As Byte() = New System.Security.Cryptography.SHA1Managed().ComputeHash(Plain)
        Dim signature As Byte() = key.Sign(HashAlgorithmEnum.SHA1, hash)
        Dim publicKey As KeyBase = KeyBase.KeyFactory("rsa", Date.Now, key.ToXmlString(True))
        Assert.False(CType(publicKey, ISigningKey).CanSign)
        Assert.True(CType(publicKey, ISigningKey).Verify(HashAlgorithmEnum.SHA1, hash, signature))
        hash(0) = CByte(hash(0) Xor 1)
        Assert.False(CType(publicKey, ISigningKey).Verify(HashAlgorithmEnum.SHA1, hash, signature))
    End Sub

    <Theory>
    <InlineData("DSA")>
    <InlineData("HMAC")>
    <InlineData("RSA")>
    Public Sub EnvelopedSignatureVerifiesAndDetectsTampering(ByVal algorithm As String)
        Dim key As ISigningKey = If(algorithm = "DSA", CType(New DsaKeyPair("dsa"), ISigningKey),
                                    If(algorithm = "HMAC", CType(New HmacKey("hmac"), ISigningKey), New RsaKeyPair("rsa")))
        Dim signed As String = EnvelopedSignature.Sign("<rates year=""2024""><rate>1.02</rate></rates>", key)
        Assert.True(New EnvelopedSignature(signed).Verify(key))
        Assert.False(New EnvelopedSignature(signed.Replace("1.02", "1.03")).Verify(key))
        Assert.Throws(Of InvalidOperationException)(Function() EnvelopedSignature.Sign(signed, key))
    End Sub

    <Fact>
    Public Sub PublicKeyCannotSignAndKeysDescribeTheirCapabilities()
        Dim dsa As New DsaKeyPair("dsa")
        Dim verifier As KeyBase = KeyBase.KeyFactory("dsa", Date.Now, dsa.ToXmlString(True))
        Assert.False(SignatureBase.CanSignWith(verifier))
        Assert.Throws(Of InvalidOperationException)(Function() EnvelopedSignature.Sign("<a/>", CType(verifier, ISigningKey)))
        Assert.Equal("Encrypt, Decrypt", KeyBase.GetCapabilitiesDescription(New RijndaelKey(), True, ", "))
        Assert.Equal("S", KeyBase.GetCapabilitiesDescription(New HmacKey("h"), False, ", "))
        Assert.Equal(4, New PasswordKey("p", Date.Now, "abcd").Size)
    End Sub

End Class
