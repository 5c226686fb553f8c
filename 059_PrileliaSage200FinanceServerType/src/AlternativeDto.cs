/*
 * Carries one alternative stock item through data-contract serialization: its code, name and
 * preferred flag, each tagged with a display label and maximum length.
 */
namespace Prilelia.Sage200.Finance.Server.Types
{
    using System.Runtime.Serialization;
    using Prilelia.DTO.Base.Attributes;

    [DataContract]
    public class AlternativeDto
    {
        [DataMember]
        [DTOField("Alternative Stock Item Code", Length = 30)]
        public string AlternativeStockItemCode { get; set; }

        [DataMember]
        [DTOField("Alternative Stock Item Name", Length = 60)]
        public string AlternativeStockItemName { get; set; }

        /// <summary>
        /// A one-character string rather than a bool, labelled Y/N; nothing here checks the value.
        /// </summary>
        [DataMember]
        [DTOField("Preferred(Y/N)?", Length = 1)]
        public string AlternativePreferred { get; set; }
    }
}
