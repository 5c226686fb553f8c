using System.IO;
using System.Xml.Serialization;

namespace Prilelia.Excelerator.Core
{
    /// <summary>
    /// Persists a serializable structure as XML with the XmlSerializer (public read/write members),
    /// to a file or a string. Range definition files (.def) and saved browse settings use it.
    /// </summary>
    public sealed class ObjectXMLSerializer<T> where T : class
    {
        private ObjectXMLSerializer()
        {
        }

        public static T Load(string path)
        {
            using (var reader = new StreamReader(path))
            {
                return (T)new XmlSerializer(typeof(T)).Deserialize(reader);
            }
        }

        public static void Save(T serializableObject, string path)
        {
            using (var writer = new StreamWriter(path))
            {
                new XmlSerializer(typeof(T)).Serialize(writer, serializableObject);
            }
        }

        public static T FromString(string strValue)
        {
            using (var reader = new StringReader(strValue))
            {
                return (T)new XmlSerializer(typeof(T)).Deserialize(reader);
            }
        }

        public static string SaveToString(T serializableObject)
        {
            using (var writer = new StringWriter())
            {
                new XmlSerializer(typeof(T)).Serialize(writer, serializableObject);
                return writer.ToString();
            }
        }
    }
}
