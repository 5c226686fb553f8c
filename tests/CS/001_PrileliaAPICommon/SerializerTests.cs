/*
 * Checks that ObjectXMLWCFSerializer.Save replaces a file's whole content in both the Document and
 * the Binary format. This matters because a shorter object saved over a longer one must load back
 * with no leftover bytes.
 */
using System.IO;
using Prilelia.API.Common;
using Prilelia.API.Types.Licence;
using Xunit;

namespace Prilelia.Tests.APICommon
{
    public class SerializerTests
    {
        [Fact]
        public void SavedFileLoadsBackAfterAShorterSave()
        {
            // GetTempFileName creates the file; the finally block deletes it even when an
            // assertion fails.
            var path = Path.GetTempFileName();
            try
            {
                foreach (var format in new[] { SerializedFormat.Document, SerializedFormat.Binary })
                {
                    // The 200-character ProductCode makes the first save longer than the second
                    // one, so any tail left behind would be read by the Load below.
                    ObjectXMLWCFSerializer<LicenceInfo>.Save(new LicenceInfo { ProductCode = new string('X', 200), NumberOfUsers = 9 }, path, format);
                    ObjectXMLWCFSerializer<LicenceInfo>.Save(new LicenceInfo { ProductCode = "NL", NumberOfUsers = 3 }, path, format);

                    var loaded = ObjectXMLWCFSerializer<LicenceInfo>.Load(path, format);

                    Assert.Equal("NL", loaded.ProductCode);
                    Assert.Equal(3, loaded.NumberOfUsers);
                }
            }
            finally
            {
                File.Delete(path);
            }
        }
    }
}
