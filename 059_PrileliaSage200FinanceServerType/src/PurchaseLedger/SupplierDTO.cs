/*
 * Supplier record that extends the shared trader data with bank details, payment references,
 * payment group and factor house fields. Every property passes straight through to a private
 * field. Each is serialized as a data member and labelled for the DTO layer with a DTOField name
 * and a number. The factor house and payment group are held here as flat values, not as
 * FactorHouseDTO or PaymentGroupDTO objects.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;

namespace Prilelia.Sage200.Finance.Server.Types.PurchaseLedger
{
    [DataContract]
    public class SupplierDTO : TraderDTO
    {
        /* Fields */

        private string _SortCode;
        /// <summary>
        /// No setter in this class trims or checks its value against the number in its DTOField
        /// attribute, so any limit must be enforced by callers.
        /// </summary>
        private string _AccountNumber;
        private string _AccountName;
        private string _BankPaymentReference;
        private string _IBAN;
        private string _SwiftNumber;
        private string _RollNumber;
        private string _BACSReference;
        private string _AdditionalReference;
        private string _NonUKSortCode;
        /// <summary>
        /// PaymentGroup is nullable, so null means no group is assigned, whereas
        /// PaymentGroupDTO.Code is a plain int. PaymentGroupDescription is stored separately and is
        /// not derived from the code.
        /// </summary>
        private int? _PaymentGroup;
        private string _PaymentGroupDescription;
        private string _FactorHouseName;
        private string _FactorHouseTelephone;
        private string _FactorHousePostCode;

        /* Constructors */

        public SupplierDTO()
        {
        }

        /* Properties */

        [DataMember]
        [DTOField("Sort Code", 8)]
        public string SortCode
        {
            get { return _SortCode; }
            set { _SortCode = value; }
        }

        [DataMember]
        [DTOField("Account Number", 20)]
        public string AccountNumber
        {
            get { return _AccountNumber; }
            set { _AccountNumber = value; }
        }

        [DataMember]
        [DTOField("Account Name", 60)]
        public string AccountName
        {
            get { return _AccountName; }
            set { _AccountName = value; }
        }

        [DataMember]
        [DTOField("Bank Payment Reference", 60)]
        public string BankPaymentReference
        {
            get { return _BankPaymentReference; }
            set { _BankPaymentReference = value; }
        }

        /// <summary>
        /// IBAN and SwiftNumber are stored exactly as given, with no format check in this class.
        /// </summary>
        [DataMember]
        [DTOField("IBAN", 40)]
        public string IBAN
        {
            get { return _IBAN; }
            set { _IBAN = value; }
        }

        [DataMember]
        [DTOField("Swift Number", 11)]
        public string SwiftNumber
        {
            get { return _SwiftNumber; }
            set { _SwiftNumber = value; }
        }

        [DataMember]
        [DTOField("Roll Number", 30)]
        public string RollNumber
        {
            get { return _RollNumber; }
            set { _RollNumber = value; }
        }

        [DataMember]
        [DTOField("BACS Reference", 60)]
        public string BACSReference
        {
            get { return _BACSReference; }
            set { _BACSReference = value; }
        }

        /// <summary>
        /// AdditionalReference is free text like the other references, and this class does not
        /// combine it with BACSReference or BankPaymentReference.
        /// </summary>
        [DataMember]
        [DTOField("Additional Reference", 255)]
        public string AdditionalReference
        {
            get { return _AdditionalReference; }
            set { _AdditionalReference = value; }
        }

        /// <summary>
        /// NonUKSortCode is a separate field from SortCode, and neither is derived from the other.
        /// </summary>
        [DataMember]
        [DTOField("Non UK Sort Code", 20)]
        public string NonUKSortCode
        {
            get { return _NonUKSortCode; }
            set { _NonUKSortCode = value; }
        }

        [DataMember]
        [DTOField("Payment Group", 30)]
        public int? PaymentGroup
        {
            get { return _PaymentGroup; }
            set { _PaymentGroup = value; }
        }

        [DataMember]
        [DTOField("Payment Group Description", 30)]
        public string PaymentGroupDescription
        {
            get { return _PaymentGroupDescription; }
            set { _PaymentGroupDescription = value; }
        }

        [DataMember]
        [DTOField("Factor House", 60)]
        public string FactorHouseName
        {
            get { return _FactorHouseName; }
            set { _FactorHouseName = value; }
        }

        /// <summary>
        /// FactorHouseTelephone and FactorHousePostCode carry the IgnoreInBatchModification flag,
        /// which FactorHouseName does not. Any batch-modification handling that reads the flag will
        /// therefore treat these fields differently from the name.
        /// </summary>
        [DataMember]
        [DTOField("Factor House Telephone", 50, SpecialProperties = SpecialProperties.IgnoreInBatchModification)]
        public string FactorHouseTelephone
        {
            get { return _FactorHouseTelephone; }
            set { _FactorHouseTelephone = value; }
        }

        [DataMember]
        [DTOField("Factor House PostCode", 10, SpecialProperties = SpecialProperties.IgnoreInBatchModification)]
        public string FactorHousePostCode
        {
            get { return _FactorHousePostCode; }
            set { _FactorHousePostCode = value; }
        }
    }
}
