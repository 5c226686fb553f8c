/*
 * Holds one ledger detail line: goods, discount and tax amounts, narrative and analysis text, with
 * nested nominal account and project accounting objects created on first read. Only members marked
 * DataMember are serialized, so tax code, rate and number, the nominal account and the ledger link
 * stay local.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;

using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// IsReference keeps object identity, so a line reached twice is written once and shared
    /// references survive serialization.
    /// </summary>
    [DataContract(IsReference = true)]
    public class LedgerDetailDTO : ExtendedMainBusinessDTO, ITaxCode, INominalAnalysisHolder
    {
        public LedgerDetailDTO()
        { }

        [DTOField("Tax Code")]
        public string TaxCode { get; set; }

        [DataMember]
        [DTOField("Discount Value")]
        public decimal? DiscountValue { get; set; }

        [DataMember]
        [DTOField("Tax Value")]
        public decimal? TaxValue { get; set; }

        [DTOField("Tax Rate")]
        public string TaxRate { get; set; }

        [DTOField("Tax Code Number")]
        public short? TaxCodeShort { get; set; }

        [DataMember]
        [DTOField("Transaction Analysis", 30)]
        public string TransactionAnalysis { get; set; }

        [DataMember]
        [DTOField("VAT Discount")]
        public decimal? TaxDiscountAmount { get; set; }

        private FinancialNominalAccountDTO _nominalAccountDTO;

        [DTOField("Nominal Account", SpecialProperties.Internal)]
        public FinancialNominalAccountDTO NominalAccountDTO
        {
            get
            {
                // Created on demand, so the getter never returns null; setting null makes the next
                // read return a fresh empty account.
                if (_nominalAccountDTO == null)
                {
                    _nominalAccountDTO = new FinancialNominalAccountDTO();
                }

                return _nominalAccountDTO;
            }
            set { _nominalAccountDTO = value; }
        }

        private ProjectAccountingDTO _projectAccountingDTO;

        [DataMember]
        [DTOField("Project Accounting", SpecialProperties.Internal)]
        public ProjectAccountingDTO ProjectAccountingDTO
        {
            get
            {
                // The serializer reads this getter, so every serialized line carries a project
                // accounting object, even an empty one.
                if (_projectAccountingDTO == null)
                {
                    _projectAccountingDTO = new ProjectAccountingDTO();
                }

                return _projectAccountingDTO;
            }
            set { _projectAccountingDTO = value; }
        }

        [DataMember]
        [DTOField("Goods Value")]
        public decimal? Amount { get; set; }

        [DataMember]
        [DTOField("Narrative", 6000)]
        public string Narrative { get; set; }

        [DTOField("Ledger", SpecialProperties.ForeignKey)]
        public LedgerDTO LedgerDTO { get { return (LedgerDTO)this.ParentList.Parent; } set { } }
    }
}
