// Stand-in for com.softwarekey's author encryption key (library not served). It only holds the
// key as given; nothing here decrypts or verifies with it.
namespace com.softwarekey.Client.Licensing
{
    public partial class AuthorEncryptionKey
    {
        public AuthorEncryptionKey(string keyId, string keyData, bool isFile)
        {
            KeyId = keyId;
            KeyData = keyData;
            IsFile = isFile;
        }

        public string KeyId { get; }

        public string KeyData { get; }

        public bool IsFile { get; }
    }
}
