/*
 * Abstract data contract for a free text order line. It adds to the comment line the quantity,
 * unit and price fields, tax identification, delivery dates and picking and despatch comments. All
 * scalar values are nullable auto-properties with no checks of their own. The nominal and project
 * analysis objects live in backing fields and are created on first read, so code can set their
 * members without a null check.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;

namespace Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
{
    /// <summary>
    /// Free text order line: the comment line's flags plus a quantity, units, prices, tax,
    /// delivery dates and the nominal and project analysis. Additional charge and stock item lines
    /// build on it.
    /// </summary>
    [DataContract]
    public abstract class OrderFreeTextDTO : OrderCommentDTO, ITaxCode, INominalAnalysisHolder
    {
        /// <summary>
        /// Backing fields for the two analysis objects. Assigning null through either property is
        /// allowed; the next read then replaces it with a new empty instance.
        /// </summary>
        private FinancialNominalAccountDTO _nominalAccountDTO;
        private ProjectAccountingDTO _projectAccountingDTO;

        /// <summary>
        /// Protected, so only derived line classes are created. It adds no setup and leaves both
        /// analysis fields null until first read.
        /// </summary>
        protected OrderFreeTextDTO() : base()
        {
        }

        [DataMember]
        [DTOField("Line Quantity")]
        public double? LineQuantity { get; set; }

        /// <summary>
        /// Virtual, as is Unit, so derived lines can override how the price and the selling units
        /// are held.
        /// </summary>
        [DataMember]
        [DTOField("Unit Price")]
        public virtual decimal? UnitPrice { get; set; }

        [DataMember]
        [DTOField("Selling Units")]
        public virtual string Unit { get; set; }

        [DataMember]
        [DTOField("Pricing Unit")]
        public string SellingPriceUnit { get; set; }

        [DataMember]
        [DTOField("Unit Cost")]
        public decimal? UnitCost { get; set; }

        /// <summary>
        /// A value, or a percentage when it ends with %.
        /// </summary>
        [DataMember]
        [DTOField("Unit Discount")]
        public string UnitDiscount { get; set; }

        /// <summary>
        /// TaxCode, TaxRate and TaxCodeShort carry DTOField but not DataMember. In a DataContract
        /// type only DataMember members are serialized, so these three are not part of the
        /// serialized contract.
        /// </summary>
        [DTOField("Tax Code")]
        public string TaxCode { get; set; }

        [DTOField("Tax Rate")]
        public string TaxRate { get; set; }

        [DTOField("Tax Code Number")]
        public short? TaxCodeShort { get; set; }

        [DataMember]
        [DTOField("Requested Delivery Date")]
        public DateTime? RequestDeliveryDate { get; set; }

        [DataMember]
        [DTOField("Promised Delivery Date")]
        public DateTime? PromiseDeliveryDate { get; set; }

        [DataMember]
        [DTOField("Confirmation Required")]
        public string ConfirmationRequired { get; set; }

        [DataMember]
        [DTOField("Picking List Comment")]
        public string PickingList { get; set; }

        [DataMember]
        [DTOField("Despatch Note Comment")]
        public string DespatchNote { get; set; }

        /// <summary>
        /// Never null on read: an empty account is created on first access.
        /// </summary>
        [DataMember]
        [DTOField("Nominal Account", SpecialProperties.Internal)]
        public FinancialNominalAccountDTO NominalAccountDTO
        {
            // The getter allocates when the field is null, so even a serializer reading the
            // property for output gets an empty account rather than null.
            get
            {
                if (_nominalAccountDTO == null)
                {
                    _nominalAccountDTO = new FinancialNominalAccountDTO();
                }
                return _nominalAccountDTO;
            }
            set { _nominalAccountDTO = value; }
        }

        [DataMember]
        [DTOField("Project Accounting", SpecialProperties.Internal)]
        public ProjectAccountingDTO ProjectAccountingDTO
        {
            get
            {
                if (_projectAccountingDTO == null)
                {
                    _projectAccountingDTO = new ProjectAccountingDTO();
                }
                return _projectAccountingDTO;
            }
            set { _projectAccountingDTO = value; }
        }
    }
}
