/*
 * Holds one cash book line for a receipt or, through CBPaymentDetailDTO, a payment: reference,
 * narrative, date, goods, tax, gross and bank charge amounts, analysis code, tax code and an
 * optional project. The NominalAccountDTO and ProjectAccountingDTO child objects are created on
 * first read, so their getters never return null. The line reaches its header through CBCommonDTO,
 * which follows ParentList to its Parent, and IsProjectLine caches whether a project code was
 * given. Only members marked DataMember belong to the data contract.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Server.Types;
using System;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts
{
    [DataContract]
    public class CBReceiptDetailDTO : ExtendedMainBusinessDTO, ITaxCode, INominalAnalysisHolder
    {
        private FinancialNominalAccountDTO _nominalAccountDTO;
        private ProjectAccountingDTO _projectAccountingDTO;
        private String _Reference;
        private String _Description;
        /// <summary>
        /// The date and amount fields are nullable, so a value that was never set stays null rather
        /// than becoming zero or DateTime.MinValue.
        /// </summary>
        private Nullable<DateTime> _TransactionDate;
        private Nullable<decimal> _GoodsAmount;
        private String _TaxCode;
        private Nullable<decimal> _TaxAmount;
        private Nullable<decimal> _ValueToBill;
        private String _TransactionAnalysisCode;
        private String _TaxRate;
        private Nullable<decimal> _GrossAmount;
        private Nullable<decimal> _BankCharges;
        private string _ChargesType;
        /// <summary>
        /// Cache for IsProjectLine, which stays null until that getter first runs.
        /// </summary>
        private Nullable<bool> _isProjectLine;
        private Nullable<short> _TaxCodeShort;


        public CBReceiptDetailDTO()
        {
            // Every new line starts with ChargesType "N" rather than null.
            ChargesType = "N";
        }
        
        /// <summary>
        /// This member has no DataMember attribute, so the nominal account is left out of data
        /// contract serialization.
        /// </summary>
        [DTOField("Nominal Account", SpecialProperties.Internal)]
        public FinancialNominalAccountDTO NominalAccountDTO{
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
        [DTOField("Project Accounting", SpecialProperties.ChildObject)]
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

        [DataMember]
        [DTOField("Reference")]
        public String Reference
        {
            get { return _Reference; }
            set { _Reference = value; }
        }
        [DataMember]
        [DTOField("Narrative")]
        public String Description
        {
            get { return _Description; }
            set { _Description = value; }
        }
        [DataMember]
        [DTOField("Transaction Date")]
        public Nullable<DateTime> TransactionDate
        {
            get { return _TransactionDate; }
            set { _TransactionDate = value; }
        }
        [DataMember]
        [DTOField("Goods Value")]
        public Nullable<decimal> GoodsAmount
        {
            get { return _GoodsAmount; }
            set { _GoodsAmount = value; }
        }
       
      
        /// <summary>
        /// TaxCode has no DataMember attribute, and neither do TaxRate and ChargesType, so none of
        /// the three is serialized with the line.
        /// </summary>
        [DTOField("Tax Code")]
        public String TaxCode
        {
            get { return _TaxCode; }
            set { _TaxCode = value; }
        }

        [DataMember]
        [DTOField("Tax Value")]
        public Nullable<decimal> TaxAmount
        {
            get { return _TaxAmount; }
            set { _TaxAmount = value; }
        }
        [DataMember]
        [DTOField("Value To Bill")]
        public Nullable<decimal> ValueToBill
        {
            get { return _ValueToBill; }
            set { _ValueToBill = value; }
        }
       
        [DataMember]
        [DTOField("Analysis Code")]
        public String TransactionAnalysisCode
        {
            get { return _TransactionAnalysisCode; }
            set { _TransactionAnalysisCode = value; }
        }

        [DTOField("Tax Rate")]
        public String TaxRate
        {
            get { return _TaxRate; }
            set { _TaxRate = value; }
        }

        [DataMember]
        [DTOField("Gross Value")]
        public Nullable<decimal> GrossAmount
        {
            get { return _GrossAmount; }
            set { _GrossAmount = value; }
        }
        [DataMember]
        [DTOField("Bank Charges")]
        public Nullable<decimal> BankCharges
        {
            get { return _BankCharges; }
            set { _BankCharges = value; }
        }
        public string ChargesType
        {
            get { return _ChargesType; }
            set { _ChargesType = value; }
        }

        [DTOField("CB Receipt", SpecialProperties.ParentList)]
        public CBCommonDTO CBCommonDTO
        {
            // Works only when the line sits in a list whose Parent is a CBCommonDTO, for example a
            // detail list built by its receipt or payment; any other parent makes the cast fail.
            get { return (CBCommonDTO)this.ParentList.Parent; }
            set { ; }//Needed for partial list view customisation only
        }

        public bool IsProjectLine
        {
            get
            {
                // Computed on first read and then cached: a ProjectCode of "P1" gives true, while
                // null, empty or whitespace gives false. Later changes to ProjectCode do not alter
                // the result, and reading ProjectAccountingDTO here creates an empty one if none
                // was set.
                if (!_isProjectLine.HasValue.Equals(true))
                {
                    _isProjectLine = this.ProjectAccountingDTO != null && !string.IsNullOrWhiteSpace(this.ProjectAccountingDTO.ProjectCode);
                }
                return _isProjectLine.Value;
            }
        }

        #region Implements ITaxCode
        /// <summary>
        /// The numeric tax code for ITaxCode, kept apart from the string TaxCode and also left out
        /// of the data contract.
        /// </summary>
        [DTOField("Tax Code Number")]
        public short? TaxCodeShort
        {
            get { return _TaxCodeShort; }
            set { _TaxCodeShort = value; }
        }

        #endregion
    }
}
