using BOEMaxApiUtilities;
using Xunit;

public class EncryptionTests
{
    [Fact]
    public void EncryptThenDecryptGivesBackTheText()
    {
        string secret = Encryption.Encrypt("user name 42");
        Assert.NotEqual("user name 42", secret);
        Assert.Equal(secret, Encryption.Encrypt("user name 42"));
        Assert.Equal("user name 42", Encryption.Decrypt(secret));
        Assert.Equal("contraseña", Encryption.Decrypt(Encryption.Encrypt("contraseña")));
    }
}
