using System.Collections.Generic;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.SupplierPriceList.Server
{
    /// <summary>
    /// The price list lines of one supplier to delete: the lines of the listed stock codes, or all
    /// of them. The delete validator keeps the lines it found in SageObject.
    /// </summary>
    public class ItemToDelete : ExtendedMainBusinessDTO
    {
        public string Supplier { get; set; }

        public List<string> Codes { get; set; }

        public bool? DeleteAllCodes { get; set; }
    }
}
