/*
 * Checks that Encrypt changes the text, Decrypt restores it even with a space inside, and Decrypt
 * of an empty string gives empty.
 */
using Xunit;

namespace Tests
{
    public class LicenceTests
    {
        [Fact]
        public void EncryptThenDecryptGivesTheStringBack()
        {
            string secret = lic.licence.Encrypt("ledger,pass word");
            Assert.NotEqual("ledger,pass word", secret);
            Assert.Equal("ledger,pass word", lic.licence.Decrypt(secret));
            Assert.Equal("", lic.licence.Decrypt(""));
        }
    }
}
