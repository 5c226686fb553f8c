// Stand-in for com.softwarekey's writable licence file (library not served). The real library's
// signature check can't be had here, so no licence file is ever accepted: LoadFile always
// answers false and the licence stays empty, unlicensed.
using System.Collections.Generic;
using System.Xml.Linq;

namespace com.softwarekey.Client.Licensing
{
    public partial class WritableLicense
    {
        public WritableLicense(AuthorEncryptionKey encryptionKey, bool signed, bool encrypted, int productId, string productVersion,
            List<SystemIdentifierAlgorithm> identifierAlgorithms)
        {
            EncryptionKey = encryptionKey;
            IdentifierAlgorithms = identifierAlgorithms ?? new List<SystemIdentifierAlgorithm>();
        }

        protected AuthorEncryptionKey EncryptionKey { get; }

        protected List<SystemIdentifierAlgorithm> IdentifierAlgorithms { get; }

        /// <summary>Never accepts a file: no signature can be verified here.</summary>
        public bool LoadFile(string path)
        {
            return false;
        }

        /// <summary>Writes the licence held, which is always empty here.</summary>
        public void WriteLicenseFile(string path)
        {
            new XDocument(new XElement("License")).Save(path);
        }
    }
}
