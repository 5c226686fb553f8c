/*
 * Carries a sales ledger customer record across a data contract boundary. To what TraderDTO holds,
 * it adds a DUNS code, tax and billing defaults, credit control, statement and document layouts,
 * pricing fields and head office links. Every property passes straight through to its own private
 * field, declared at the bottom of the class, with no validation, defaulting or cross-field logic,
 * so whatever the caller sets is exactly what gets serialized. Each public property carries both
 * DataMember and DTOFieldAttribute, which put it in the serialized contract and attach its
 * descriptive text.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;
using System.ServiceModel;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;

namespace Prilelia.Sage200.Finance.Server.Types.SalesLedger
{
    /// <summary>
    /// With DataContract, only members marked DataMember are serialized, and all fifteen properties
    /// declared in this class are marked that way.
    /// </summary>
    [System.Runtime.Serialization.DataContractAttribute()]
    public class CustomerDTO : TraderDTO
    {
        #region DataMembers
        /// <summary>
        /// Stored as a plain string with no format or length check here, so any leading zeros or
        /// separators are kept exactly as given.
        /// </summary>
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("D-U-N-S Number", 9)]
        public string DUNSCode
        {
            get
            {
                return _DUNSCode;
            }

            set
            {
                _DUNSCode = value;
            }
        }
        #endregion DataMembers

        #region PaymentDetailsDataMembers
        /// <summary>
        /// The field text asks for Y/N, but the value is a nullable bool, so a caller can send
        /// true, false or null, and null stays distinct from false after serialization.
        /// </summary>
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Use Tax Code As SOP Default?(Y/N)", 1)]
        public bool? UsetaxcodeasSOPdefault
        {
            get
            {
                return _UsetaxcodeasSOPdefault;
            }

            set
            {
                _UsetaxcodeasSOPdefault = value;
            }
        }
        #endregion PaymentDetailsDataMembers

        #region CreditControlDataMembers
        /// <summary>
        /// Nullable decimal, so null and 0 remain different values; nothing here limits the range,
        /// and values such as 150 or -5 pass through unchanged.
        /// </summary>
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Finance Charges(%)")]
        public decimal? FinanceCharges
        {
            get
            {
                return _FinanceCharges;
            }

            set
            {
                _FinanceCharges = value;
            }
        }
        #endregion CreditControlDataMembers

        #region OutputDataMembers
        /// <summary>
        /// Statement production and the two layout properties below are free text; no check ties
        /// them to any list of known options.
        /// </summary>
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Statement Production", 16)]
        public string StatementProduction
        {
            get
            {
                return _StatementProduction;
            }

            set
            {
                _StatementProduction = value;
            }
        }

        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Sales Invoice Layout", 30)]
        public string SalesInvoiceLayout
        {
            get
            {
                return _SalesInvoiceLayout;
            }

            set
            {
                _SalesInvoiceLayout = value;
            }
        }

        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Sales Credit Note Layout", 30)]
        public string SalesCreditNoteLayout
        {
            get
            {
                return _SalesCreditNoteLayout;
            }

            set
            {
                _SalesCreditNoteLayout = value;
            }
        }

        /// <summary>
        /// Uses the same nullable Y/N pattern as UsetaxcodeasSOPdefault, so null, true and false
        /// are three distinct serialized states.
        /// </summary>
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Use Consolidating Billing?(Y/N)", 1)]
        public bool? UseConsolidatingBilling
        {
            get
            {
                return _UseConsolidatingBilling;
            }

            set
            {
                _UseConsolidatingBilling = value;
            }
        }
        #endregion OutputDataMembers

        #region PricingDataMembers
        /// <summary>
        /// Unlike FinanceCharges, the field text names no unit, and the value is stored exactly as
        /// set, with no rounding or range check.
        /// </summary>
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Invoice Discount")]
        public decimal? InvoiceDiscount
        {
            get { return _InvoiceDiscount; }
            set { _InvoiceDiscount = value; }
        }

        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Line Discount")]
        public decimal? LineDiscount
        {
            get { return _LineDiscount; }
            set { _LineDiscount = value; }
        }

        /// <summary>
        /// Price band, discount group and order value discount are held as strings, not numbers,
        /// and no lookup against other records happens here.
        /// </summary>
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Price Band", 50)]
        public string PriceBand
        {
            get { return _PriceBand; }
            set { _PriceBand = value; }
        }

        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Discount Group", 50)]
        public string DiscountGroup
        {
            get { return _DiscountGroup; }
            set { _DiscountGroup = value; }
        }

        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Order Value Discount", 50)]
        public string OrderValueDiscount
        {
            get { return _OrderValueDiscount; }
            set { _OrderValueDiscount = value; }
        }
        #endregion PricingDataMembers

        #region DeliveryDataMembers
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Head Office Status", 50)]
        public string HeadOfficeStatus
        {
            get { return _HeadOfficeStatus; }
            set { _HeadOfficeStatus = value; }
        }

        /// <summary>
        /// A plain string like HeadOfficeStatus; no link to another CustomerDTO is resolved or
        /// checked in this class.
        /// </summary>
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Associated Head Office")]
        public string AssociatedHeadOffice
        {
            get { return _AssociatedHeadOffice; }
            set { _AssociatedHeadOffice = value; }
        }

        /// <summary>
        /// The property name is spelled as shown and, because DataMember sets no Name, it is also
        /// the serialized member name, so renaming it changes the data contract for existing
        /// clients.
        /// </summary>
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Produce Statement For Customers?(Y/N)", 1)]
        public bool? ProductedStatmentForCustomers
        {
            get { return _ProductedStatmentForCustomers; }
            set { _ProductedStatmentForCustomers = value; }
        }
        #endregion DeliveryDataMembers

        #region Private Variables

        /// <summary>
        /// Backing fields for the properties above; none is initialized, so the strings start as
        /// null and the nullable values start without a value.
        /// </summary>
        private string _DUNSCode;
        private bool? _UsetaxcodeasSOPdefault;
        private decimal? _FinanceCharges;
        private string _StatementProduction;
        private string _SalesInvoiceLayout;
        private string _SalesCreditNoteLayout;
        private bool? _UseConsolidatingBilling;
        private decimal? _InvoiceDiscount;
        private decimal? _LineDiscount;
        private string _PriceBand;
        private string _DiscountGroup;
        private string _OrderValueDiscount;
        private string _HeadOfficeStatus;
        private string _AssociatedHeadOffice;
        private bool? _ProductedStatmentForCustomers;

        #endregion Private Variables

    }
}
