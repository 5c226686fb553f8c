using System;
using System.IO;
using System.Xml;
using System.Text;
using System.Runtime.Serialization;
using System.IO.IsolatedStorage;
using System.Security.Cryptography;
using System.Security.Cryptography.Xml;

namespace Prilelia.API.Common
{
    /// <summary>
    /// A utility class which enables a standard way to persist serializable structures to XML - uses DataContract attributes
    /// </summary>
    public sealed class ObjectXMLWCFSerializer<T> where T : class
    {
        /// <summary>
        /// Private constructor: every member is static, so the type is only ever used through
        /// ObjectXMLWCFSerializer&lt;T&gt;.Method calls.
        /// </summary>
        private ObjectXMLWCFSerializer()
        {
        }

        /// <summary>
        /// Load an instance of a class from a well formed document within the file system.
        /// </summary>
        /// <typeparam name="T">The type of the structure to read.</typeparam>
        /// <param name="path">The path where the serialized file is to be read from.</param>
        /// <returns>An instance of T which has been loaded from file.</returns>
        public static T Load(string path)
        {
            // Text XML load with no extra known types; the file must already exist, since
            // StreamReader does not create it.
            return ObjectXMLWCFSerializer<T>.LoadFromDocumentFormat(null, path, null);
        }

        public static T FromString(string strValue)
        {
            // Parses the string as XML text with DTD processing prohibited; a null string throws
            // from StringReader.
            return ObjectXMLWCFSerializer<T>.LoadFromString(null, strValue);
        }

        /// <summary>
        /// Load an instance of a class from a file in the file system using serialization semantics chosen by the caller.
        /// </summary>
        /// <typeparam name="T">The type of the structure to read.</typeparam>
        /// <param name="path">The path where the serialized file is to be read from.</param>
        /// <param name="serializedFormat1">The serialization semantics to use when reding the serialized file.</param>
        /// <returns>An instance of T which has been loaded from file.</returns>
       
        public static T Load(string path, SerializedFormat serializedFormat1)
        {
            // Stays null for any format value other than Binary or Document, so callers must
            // handle a null result.
            T t = null;
            
            switch (serializedFormat1)
            {
                case SerializedFormat.Binary:
                    // Binary files are opened read-only with Open, so a missing path throws
                    // rather than returning null.
                    t = ObjectXMLWCFSerializer<T>.LoadFromBinaryFormat(path, null);
                    break;
                case SerializedFormat.Document:
                    t = ObjectXMLWCFSerializer<T>.LoadFromDocumentFormat(null, path, null);
                    break;
            }

            return t;
        }

        /// <summary>
        /// Load an instance of a class from a well formed document within the file system.
        /// </summary>
        /// <typeparam name="T">The type of the structure to read.</typeparam>
        /// <param name="path">The path where the serialized file is to be read from.</param>
        /// <param name="extraTypes">Types that should be recognized during deserialization of the referenced object.</param>
        /// <returns>An instance of T which has been loaded from file.</returns>
        
        public static T Load(string path, System.Type[] extraTypes)
        {
            return ObjectXMLWCFSerializer<T>.LoadFromDocumentFormat(extraTypes, path, null);
        }

        /// <summary>
        /// Load an instance of a class from a well formed document within the file system.
        /// </summary>
        /// <typeparam name="T">The type of the structure to read.</typeparam>
        /// <param name="fileName">The name of the file containing the stored serialized object</param>
        /// <param name="isolatedStorageDirectory">The <see cref="IsolatedStorageFile"/> from which the object is to be loaded.</param>
        /// <returns>An instance of T which has been loaded from file.</returns>
        
        public static T Load(string fileName, IsolatedStorageFile isolatedStorageDirectory)
        {
            return ObjectXMLWCFSerializer<T>.LoadFromDocumentFormat(null, fileName, isolatedStorageDirectory);
        }

        /// <summary>
        /// Load an instance of a class from a file in the <see cref="IsolatedStorageFile"/> using serialization semantics chosen by the caller.
        /// </summary>
        /// <typeparam name="T">The type of the structure to read.</typeparam>
        /// <param name="fileName">The name of the file containing the stored serialized object</param>
        /// <param name="isolatedStorageDirectory">The <see cref="IsolatedStorageFile"/> from which the object is to be loaded.</param>
        /// <param name="serializedFormat1">The serialization semantics to use when reding the serialized file.</param>
        /// <returns>An instance of T which has been loaded from file.</returns>
        
        public static T Load(string fileName, IsolatedStorageFile isolatedStorageDirectory, SerializedFormat serializedFormat1)
        {
            T t = null;
            
            switch (serializedFormat1)
            {
                case SerializedFormat.Binary:
                    t = ObjectXMLWCFSerializer<T>.LoadFromBinaryFormat(fileName, isolatedStorageDirectory);
                    break;
                case SerializedFormat.Document:
                    t = ObjectXMLWCFSerializer<T>.LoadFromDocumentFormat(null, fileName, isolatedStorageDirectory);
                    break;
            }

            return t;
        }

        /// <summary>
        /// Load an instance of a class from a well formed document within the <see cref="IsolatedStorageFile"/>.
        /// </summary>
        /// <typeparam name="T">The type of the structure to read.</typeparam>
        /// <param name="fileName">The name of the file containing the stored serialized object</param>
        /// <param name="isolatedStorageDirectory">The <see cref="IsolatedStorageFile"/> from which the object is to be loaded.</param>
        /// <param name="extraTypes">Types that should be recognized during deserialization of the referenced object.</param>
        /// <returns>An instance of T which has been loaded from file.</returns>
        
        public static T Load(string fileName, IsolatedStorageFile isolatedStorageDirectory, System.Type[] extraTypes)
        {
            return ObjectXMLWCFSerializer<T>.LoadFromDocumentFormat(extraTypes, fileName, isolatedStorageDirectory);
        }

        /// <summary>
        /// Save the contents of an (serializable) object to an xml document within the file system.
        /// </summary>
        /// <typeparam name="T">The type of the object to be saved.</typeparam>
        /// <param name="serializableObject">The object to save.</param>
        /// <param name="path">The path where the serialized file is to be stored.</param>
        
        public static void Save(T serializableObject, string path)
        {
            ObjectXMLWCFSerializer<T>.SaveToDocumentFormat(serializableObject, null, path, null);
        }

        public static string SaveToString(T serializableObject)
        {
            return ObjectXMLWCFSerializer<T>.SaveToString(serializableObject, null);
        }

        /// <summary>
        /// Save the contents of an (serializable) object to a file within the file system using serialization semantics chosen by the caller.
        /// </summary>
        /// <typeparam name="T">The type of the object to be saved.</typeparam>
        /// <param name="serializableObject">The object to save.</param>
        /// <param name="path">The path where the serialized file is to be stored.</param>
        /// <param name="serializedFormat">The serialization semantics to use when reding the serialized file.</param>
        
        public static void Save(T serializableObject, string path, SerializedFormat serializedFormat1)
        {
            switch (serializedFormat1)
            {
                case SerializedFormat.Binary:
                    ObjectXMLWCFSerializer<T>.SaveToBinaryFormat(serializableObject, path, null);
                    break;
                case SerializedFormat.Document:
                    ObjectXMLWCFSerializer<T>.SaveToDocumentFormat(serializableObject, null, path, null);
                    break;
            }
        }

        /// <summary>
        /// Save the contents of an (serializable) object to a well-formed xml document within the file system..
        /// </summary>
        /// <typeparam name="T">The type of the object to be saved.</typeparam>
        /// <param name="serializableObject">The object to save.</param>
        /// <param name="path">The path where the serialized file is to be stored.</param>
        /// <param name="extraTypes">Types that should be recognized during deserialization of the referenced object.</param>
        
        public static void Save(T serializableObject, string path, System.Type[] extraTypes)
        {
            ObjectXMLWCFSerializer<T>.SaveToDocumentFormat(serializableObject, extraTypes, path, null);
        }

        /// <summary>
        /// Save the contents of an (serializable) object to a well-formed xml document within the <see cref="IsolatedStorageFile"/>.
        /// </summary>
        /// <typeparam name="T">The type of the object to be saved.</typeparam>
        /// <param name="serializableObject">The object to save.</param>
        /// <param name="fileName">The name of the file containing the stored serialized object</param>
        /// <param name="isolatedStorageDirectory">The <see cref="IsolatedStorageFile"/> from which the object's file is to be stored.</param>
        
        public static void Save(T serializableObject, string fileName, IsolatedStorageFile isolatedStorageDirectory)
        {
            ObjectXMLWCFSerializer<T>.SaveToDocumentFormat(serializableObject, null, fileName, isolatedStorageDirectory);
        }

        /// <summary>
        /// Save the contents of an (serializable) object to a file within the <see cref="IsolatedStorageFile"/> using serialization semantics chosen by the caller.
        /// </summary>
        /// <typeparam name="T">The type of the object to be saved.</typeparam>
        /// <param name="serializableObject">The object to save.</param>
        /// <param name="fileName">The name of the file containing the stored serialized object</param>
        /// <param name="isolatedStorageDirectory">The <see cref="IsolatedStorageFile"/> from which the object is to be loaded.</param>
        /// <param name="serializedFormat">The serialization semantics to use when reding the serialized file.</param>
        
        public static void Save(T serializableObject, string fileName, IsolatedStorageFile isolatedStorageDirectory, SerializedFormat serializedFormat1)
        {
            switch (serializedFormat1)
            {
                case SerializedFormat.Binary:
                    ObjectXMLWCFSerializer<T>.SaveToBinaryFormat(serializableObject, fileName, isolatedStorageDirectory);
                    break;
                case SerializedFormat.Document:
                    ObjectXMLWCFSerializer<T>.SaveToDocumentFormat(serializableObject, null, fileName, isolatedStorageDirectory);
                    break;
            }
        }

        /// <summary>
        /// Save the contents of an (serializable) object to a well-formed xml document within the <see cref="IsolatedStorageFile"/>.
        /// </summary>
        /// <typeparam name="T">The type of the object to be saved.</typeparam>
        /// <param name="serializableObject">The object to save.</param>
        /// <param name="fileName">The name of the file containing the stored serialized object</param>
        /// <param name="isolatedStorageDirectory">The <see cref="IsolatedStorageFile"/> from which the object is to be loaded.</param>
        /// <param name="extraTypes">Types that should be recognized during deserialization of the referenced object.</param>
        
        public static void Save(T serializableObject, string fileName, IsolatedStorageFile isolatedStorageDirectory, System.Type[] extraTypes)
        {
            ObjectXMLWCFSerializer<T>.SaveToDocumentFormat(serializableObject, extraTypes, fileName, isolatedStorageDirectory);
        }

        /// <summary>
        /// Create a FileStream using the specified folder and path.
        /// </summary>
        /// <param name="isolatedStorageFolder">The <see cref="IsolatedStorageFile"/> for which the stream is to be opened.</param>
        /// <param name="path">The path to the file.</param>
        /// <returns>A valid FileStream instance or null.</returns>
        
        private static FileStream CreateFileStream(IsolatedStorageFile isolatedStorageFolder, string path)
        {
            FileStream fileStream = null;
            
            if (isolatedStorageFolder == null)
            {
                fileStream = new FileStream(path, FileMode.OpenOrCreate);
            }
            else
            {
                fileStream = new IsolatedStorageFileStream(path, System.IO.FileMode.OpenOrCreate, isolatedStorageFolder);
            }

            return fileStream;
        }

        /// <summary>
        /// Load the serialized file using the binary XML format of the <see cref="DataContractSerializer"/>.
        /// </summary>
        /// <param name="path">The path to the source of the serialized object.</param>
        /// <param name="isolatedStorageDirectory">The <see cref="IsolatedStorageFile"/> from which the object is to be loaded.</param>
        /// <returns>>An instance of an (serializable) object that was persisted to disk.</returns>
        
        private static T LoadFromBinaryFormat(string path, IsolatedStorageFile isolatedStorageFolder)
        {
            T t = null;
            
            // Opened read-only with Open, so a missing file throws and nothing is created on disk.
            using (FileStream fileStream = isolatedStorageFolder == null
                ? new FileStream(path, FileMode.Open, FileAccess.Read)
                : new IsolatedStorageFileStream(path, FileMode.Open, FileAccess.Read, isolatedStorageFolder))
            {
                // XmlDictionaryReaderQuotas.Max lifts all size and depth limits, so a large or
                // deeply nested file is read in full.
                using (XmlDictionaryReader binaryReader = XmlDictionaryReader.CreateBinaryReader(fileStream, XmlDictionaryReaderQuotas.Max))
                {
                    // The "as T" cast yields null rather than throwing if the root deserializes to
                    // an unrelated type.
                    t = ObjectXMLWCFSerializer<T>.CreateXmlSerializer(null).ReadObject(binaryReader) as T;
                }
            }

            return t;
        }

        /// <summary>
        /// Deserialize the structure from a serialized string.
        /// </summary>
        /// <typeparam name="T">The type of the structure to read.</typeparam>
        /// <param name="extraTypes">Types that should be recognized during deserialization of the referenced object.</param>
        /// <param name="stringobject">The serialized object.</param>
        /// <returns>An instance of T which has been loaded from the string.</returns>
        
        private static T LoadFromString(Type[] extraTypes, string stringobject)
        {
            T t1 = null;

            using (TextReader textReaderString = new StringReader(stringobject))
            {
                // DtdProcessing.Prohibit makes any DOCTYPE in the input throw instead of being
                // expanded.
                using (System.Xml.XmlReader xmlReader = new System.Xml.XmlTextReader(textReaderString) { DtdProcessing = DtdProcessing.Prohibit })
                {
                    t1 = ObjectXMLWCFSerializer<T>.CreateXmlSerializer(extraTypes).ReadObject(xmlReader) as T;

                }
            }

            return t1; 
        }


        /// <summary>
        /// Deserialize the structure from a specified path.
        /// </summary>
        /// <typeparam name="T">The type of the structure to read.</typeparam>
        /// <param name="path">The path where the serialized file is to be read from.</param>
        /// <returns>An instance of T which has been loaded from file.</returns>
        
        private static T LoadFromDocumentFormat(Type[] extraTypes, string path, IsolatedStorageFile isolatedStorageFolder)
        {
            T t = null;
            
            using (TextReader textReader = ObjectXMLWCFSerializer<T>.CreateTextReader(isolatedStorageFolder, path))
            {
                using (System.Xml.XmlReader xmlReader = new System.Xml.XmlTextReader(textReader) { DtdProcessing = DtdProcessing.Prohibit })
                {
                    t = ObjectXMLWCFSerializer<T>.CreateXmlSerializer(extraTypes).ReadObject(xmlReader) as T;
                }
            }

            return t;
        }

        /// <summary>
        /// Create a <see cref="TextReader"/> from the specified <see cref="IsolatedStorageFile"/> that contains the source of the object to be loaded
        /// </summary>
        /// <param name="isolatedStorageFolder">The <see cref="IsolatedStorageFile"/> from which the object is to be loaded.</param>
        /// <param name="path">The name of the file from which the object is to be retrived.</param>
        /// <returns>The newly created <see cref="TextReader"/>.</returns>
        
        private static TextReader CreateTextReader(IsolatedStorageFile isolatedStorageFolder, string path)
        {
            TextReader textReader = null;

            if (isolatedStorageFolder == null)
            {
                textReader = new StreamReader(path);
            }
            else
            {
                // FileMode.Open here, unlike the binary path, so a missing isolated-storage file
                // throws instead of being created.
                textReader = new StreamReader(new IsolatedStorageFileStream(path, System.IO.FileMode.Open, isolatedStorageFolder));
            }

            return textReader;
        }

        /// <summary>
        /// Create a <see cref="TextWriter"/> from the specified <see cref="IsolatedStorageFile"/> that contains the source of the object to be loaded
        /// </summary>
        /// <param name="isolatedStorageFolder">The <see cref="IsolatedStorageFile"/> from which the object is to be loaded.</param>
        /// <param name="path">The name of the file from which the object is to be retrived.</param>
        /// <returns>The newly created <see cref="TextWriter"/>.</returns>
        
        private static TextWriter CreateTextWriter(IsolatedStorageFile isolatedStorageFolder, string path)
        {
            TextWriter textWriter = null;

            if (isolatedStorageFolder == null)
            {
                textWriter = new StreamWriter(path);
            }
            else
            {
                // FileMode.Create truncates an existing file, so a shorter document leaves no
                // trailing bytes from the old one.
                textWriter = new StreamWriter(new IsolatedStorageFileStream(path, System.IO.FileMode.Create, isolatedStorageFolder));
            }

            return textWriter;
        }

        /// <summary>
        /// Create a new <see cref="DataContractSerializer"/> to serialize or deserialize type T.
        /// </summary>
        /// <param name="extraTypes">Types that should be recognized during deserialization of the referenced object.</param>
        /// <returns>The newly created <see cref="DataContractSerializer"/>.</returns>
        
        private static DataContractSerializer CreateXmlSerializer(Type[] extraTypes)
        {
            Type type = typeof(T);
            DataContractSerializer dataContractSerializer = null;

            // A null extraTypes array and an empty one differ only in which constructor runs; both
            // add no known types.
            if (extraTypes != null)
            {
                dataContractSerializer = new DataContractSerializer(type, extraTypes);
            }
            else
            {
                dataContractSerializer = new DataContractSerializer(type);
            }

            return dataContractSerializer;
        }

        private static string SaveToString(T serializableObject, Type[] extraTypes)
        {
            using (var textWriter = new StringWriter())
            {
                using (System.Xml.XmlWriter xmlWriter = new System.Xml.XmlTextWriter(textWriter))
                {
                    ObjectXMLWCFSerializer<T>.CreateXmlSerializer(extraTypes).WriteObject(xmlWriter, serializableObject);
                    // Read before the writer is disposed; XmlTextWriter writes straight through to
                    // the StringWriter, so the text is already complete here.
                    return textWriter.ToString();
                }
            }


        }

        /// <summary>
        /// Serialize the object to the specified path.
        /// </summary>
        /// <typeparam name="T">The type of the object to be saved.</typeparam>
        /// <param name="serializableObject">The object to save.</param>
        /// <param name="extraTypes">Types that should be recognized during deserialization of the referenced object.</param>
        /// <param name="path">The path where the object is to be serialized.</param>
        
        private static void SaveToDocumentFormat(T serializableObject, Type[] extraTypes, string path, IsolatedStorageFile isolatedStorageFolder)
        {
            using (TextWriter textWriter = ObjectXMLWCFSerializer<T>.CreateTextWriter(isolatedStorageFolder, path))
            {
                // This encoding is never handed to the writer; the output encoding comes from the
                // TextWriter that CreateTextWriter returns.
                Encoding encoding = new UTF8Encoding(false);
                var settings = new XmlWriterSettings {Indent = true};
                using (System.Xml.XmlWriter xmlWriter = XmlWriter.Create(textWriter, settings))
                    ObjectXMLWCFSerializer<T>.CreateXmlSerializer(extraTypes).WriteObject(xmlWriter, serializableObject);
            }
        }

        /// <summary>
        /// Serialize the object contained within an <see cref="IsolatedStorageFile"/>.
        /// </summary>
        /// <typeparam name="T">The type of the object to be saved.</typeparam>
        /// <param name="serializableObject">The object to save.</param>
        /// <param name="path">The path where the object is to be serialized.</param>
        /// <param name="isolatedStorageFolder">The <see cref="IsolatedStorageFile"/> from which the object is to be saved.</param>
        
        private static void SaveToBinaryFormat(T serializableObject, string path, IsolatedStorageFile isolatedStorageFolder)
        {
            using (FileStream fileStream = ObjectXMLWCFSerializer<T>.CreateFileStream(isolatedStorageFolder, path))
            {
                // Truncation is required because CreateFileStream opens with OpenOrCreate; without
                // it a shorter object would leave old trailing bytes and corrupt the binary file.
                fileStream.SetLength(0);
                using (XmlDictionaryWriter binaryWriter = XmlDictionaryWriter.CreateBinaryWriter(fileStream))
                {
                    ObjectXMLWCFSerializer<T>.CreateXmlSerializer(null).WriteObject(binaryWriter, serializableObject);
                }
            }
        }

        /// <summary>
        /// CloseEnvelope renamed the EncryptedData root to an activation or request tag; renaming
        /// it back is required before Decrypt can find the element by tag name. Replace works on
        /// the whole text, so these words anywhere in the content are also rewritten.
        /// </summary>
        public static string OpenEnvelope(string xmlString, string encryptionKey)
        {
            xmlString = xmlString.Replace(ActivationDisplayTag, EncryptedDisplayTag).Replace(RequestDisplayTag, EncryptedDisplayTag);
            return DecryptToXML(xmlString, encryptionKey);
        }

        private static string DecryptToXML(string encryptedString, string encryptionKey)
        {
            // The key must be base64 of 16, 24 or 32 bytes; the algorithm's default IV and mode
            // apply, and the IV is read from the cipher value by EncryptedXml.
            var study = new RijndaelManaged
            {
                Key = Convert.FromBase64String(encryptionKey)
            };

            // XmlResolver = null stops external entities or DTDs from being fetched while loading.
            var encData = new XmlDocument { XmlResolver = null };
            encData.LoadXml(encryptedString);
            ObjectXMLWCFSerializer<T>.Decrypt(encData, study);

            if (study != null)
            {
                study.Clear();
            }

            // Returns the whole document after the encrypted element is replaced by its plaintext.
            return encData.InnerXml;
        }

        private const string ActivationDisplayTag = "PrileliaActivation";

        private const string RequestDisplayTag = "PrileliaRequest";

        private const string EncryptedDisplayTag = "EncryptedData";

        /// <summary>
        /// Returns false instead of throwing for empty input, malformed XML or key, zero or several
        /// Signature elements, and any other failure.
        /// </summary>
        public static bool CheckSignature(string xmlString, string signatureKey)
        {
            bool result = false;

            try
            {
                if (string.IsNullOrWhiteSpace(xmlString))
                {
                    return false;
                }

                var xmlDoc = new XmlDocument { XmlResolver = null };
                xmlDoc.LoadXml(xmlString);
                // The 2048-bit size is replaced by whatever key FromXmlString loads;
                // PersistKeyInCsp = false keeps the imported key out of the machine key store.
                using (RSACryptoServiceProvider rsaKey = new RSACryptoServiceProvider(2048))
                {
                    rsaKey.FromXmlString(signatureKey);
                    rsaKey.PersistKeyInCsp = false;
                    result = VerifySignature(xmlDoc.DocumentElement, rsaKey);
                }
            }
            catch (Exception)
            {
                return false;
            }

            return result;

        }

        /// <summary>
        /// Order matters: sign first, then encrypt, so the signature travels inside the ciphertext
        /// and is checked only after OpenEnvelope decrypts it.
        /// </summary>
        public static string CloseEnvelope(T serializableObject, string encryptionKey, string signatureKey)
        {
            string workingXml = ObjectXMLWCFSerializer<T>.SaveToString(serializableObject);
            var dataToEncrypt = new XmlDocument();
            dataToEncrypt.LoadXml(workingXml);
            string displayTag;

            // A signature key marks an activation, signed and tagged PrileliaActivation; with no
            // key a request is produced, unsigned and tagged PrileliaRequest.
            if (!string.IsNullOrWhiteSpace(signatureKey))
            {
                displayTag = ActivationDisplayTag;
                using (var rsaKey = new RSACryptoServiceProvider(2048))
                {
                    rsaKey.FromXmlString(signatureKey);
                    rsaKey.PersistKeyInCsp = false;
                    SignXml(dataToEncrypt, rsaKey);
                }
            }
            else
            {
                displayTag = RequestDisplayTag;
            }

            // Key must be base64 of a valid AES length; Encrypt chooses the matching AES URL from
            // KeySize.
            RijndaelManaged study = new RijndaelManaged {Key = Convert.FromBase64String(encryptionKey)};
            ObjectXMLWCFSerializer<T>.Encrypt(dataToEncrypt, study);

            if (study != null)
            {
                study.Clear();
            }

            // Plain text replacement across the whole output, so "EncryptedData" appearing
            // anywhere is renamed too, not only the root element.
            string result = dataToEncrypt.InnerXml.Replace(EncryptedDisplayTag, displayTag);
            return result;
        }


        private static void SignXml(XmlDocument xmlDoc, RSA key)
        {
            // Check arguments.
            if (xmlDoc == null)
                throw new ArgumentException("xmlDoc");
            // The empty reference URI together with the enveloped transform signs the whole
            // document while leaving out the Signature element itself.
            if (key == null)
                throw new ArgumentException("Key");
            // Create a SignedXml object.

            System.Security.Cryptography.Xml.SignedXml signedXml =
                new System.Security.Cryptography.Xml.SignedXml(xmlDoc)
                {
                    SigningKey = key
                };

            // Create a reference to be signed.
            System.Security.Cryptography.Xml.Reference reference =
                new System.Security.Cryptography.Xml.Reference {Uri = ""};

            // Add an enveloped transformation to the reference.
            System.Security.Cryptography.Xml.XmlDsigEnvelopedSignatureTransform env =
                new System.Security.Cryptography.Xml.XmlDsigEnvelopedSignatureTransform();
            // Without this transform the Signature element appended below would change the signed
            // content and verification would always fail.
            reference.AddTransform(env);

            // Add the reference to the SignedXml object.
            signedXml.AddReference(reference);

            // Compute the signature.
            signedXml.ComputeSignature();

            // Get the XML representation of the signature and save
            // it to an XmlElement object.
            XmlElement xmlDigitalSignature = signedXml.GetXml();

            // Append the element to the XML document.
            xmlDoc.DocumentElement.AppendChild(xmlDoc.ImportNode(xmlDigitalSignature, true));
        }

        /// <summary>
        /// Replaces the document element itself (content = false) with an EncryptedData element, so
        /// the result keeps no readable root.
        /// </summary>
        private static void Encrypt(XmlDocument Doc, SymmetricAlgorithm Key)
        {
            if (Doc == null)
                throw new ArgumentNullException("No doc");
            if (Key == null)
                throw new ArgumentNullException("No key");

            XmlElement xmlElement = Doc.DocumentElement;

            if (xmlElement == null)
            {
                throw new XmlException("The specified element was not found");
            }

            EncryptedXml eXml = new EncryptedXml();

            // The false argument encrypts the whole element including its tag, which Decrypt's
            // ReplaceData relies on to rebuild the root.
            byte[] encryptedElement = eXml.EncryptData(xmlElement, Key, false);
            EncryptedData edElement = new EncryptedData { Type = EncryptedXml.XmlEncElementUrl };

            // Specify the encryption algorithm based on what was passed in.
            // This could be expanded to support more algorithms.

            // Specify the encryption method.
            string encryptionMethod = null;
            // TripleDES and DES choices are always overwritten by the Rijndael test below, because
            // that if/else is not chained to them; any non-Rijndael key reaches the throw.
            if (Key is TripleDES)
                encryptionMethod = EncryptedXml.XmlEncTripleDESUrl;
            else if (Key is DES)
                encryptionMethod = EncryptedXml.XmlEncDESUrl;
            // RijndaelManaged passes this test; a key size other than 128, 192 or 256 leaves
            // encryptionMethod null.
            if (Key is Rijndael)
            {
                switch (Key.KeySize)
                {
                    case 128:
                        encryptionMethod = EncryptedXml.XmlEncAES128Url;
                        break;

                    case 192:
                        encryptionMethod = EncryptedXml.XmlEncAES192Url;
                        break;

                    case 256:
                        encryptionMethod = EncryptedXml.XmlEncAES256Url;
                        break;
                }
            }
            else
            {
                // Throw an exception if the transform is not in the previous categories
                throw new CryptographicException(("The specified algorithm is not supported for XML Encryption."));
            }

            edElement.EncryptionMethod = new EncryptionMethod(encryptionMethod);
            edElement.CipherData.CipherValue = encryptedElement;
            EncryptedXml.ReplaceElement(xmlElement, edElement, false);
        }

        private static void Decrypt(XmlDocument Doc, SymmetricAlgorithm Alg)
        {
            if (Doc == null)
            {
                throw new ArgumentNullException("Doc");
            }
            if (Alg == null)
            {
                throw new ArgumentNullException("Alg");
            }

            // Find the EncryptedData element in the XmlDocument.
            XmlElement encryptedElement = Doc.GetElementsByTagName(ObjectXMLWCFSerializer<T>.EncryptedDisplayTag)[0] as XmlElement;

            // If the EncryptedData element was not found, throw an exception.
            if (encryptedElement == null)
            {
                throw new XmlException("The EncryptedData element was not found.");
            }

            // Create an EncryptedData object and populate it.
            EncryptedData edElement = new EncryptedData();
            // Only the first element with the EncryptedData tag name is decrypted.
            edElement.LoadXml(encryptedElement);

            // Create a new EncryptedXml object.
            EncryptedXml exml = new EncryptedXml();

            // Decrypt the element using the symmetric key.
            byte[] rgbOutput = exml.DecryptData(edElement, Alg);

            // Replace the encryptedData element with the plaintext XML element.
            exml.ReplaceData(encryptedElement, rgbOutput);
        }

        /// <summary>
        /// Exactly one Signature element must exist in the subtree; zero or two or more throw, and
        /// CheckSignature turns that into false.
        /// </summary>
        private static bool VerifySignature(XmlElement xmlElt, RSA key)
        {
            // Check arguments.
            if (xmlElt == null)
                throw new ArgumentException("xmlElt");
            if (key == null)
                throw new ArgumentException("Key");

            // Create a new SignedXml object and pass it
            // the XML document class.
            System.Security.Cryptography.Xml.SignedXml signedXml =
                new System.Security.Cryptography.Xml.SignedXml(xmlElt);

            // Find the "Signature" node and create a new
            // XmlNodeList object.
            XmlNodeList nodeList = xmlElt.GetElementsByTagName("Signature");

            // Throw an exception if no signature was found.
            if (nodeList.Count <= 0)
            {
                throw new CryptographicException("Verification failed: No Signature was found in the document.");
            }

            // Throw an exception if more than one signature was found.
            if (nodeList.Count >= 2)
            {
                throw new CryptographicException("Verification failed: More that one signature was found for the document.");
            }

            // Load the first <signature> node.
            signedXml.LoadXml((XmlElement)nodeList[0]);

            // Check the signature and return the result.
            return signedXml.CheckSignature(key);
        }
    }
}
