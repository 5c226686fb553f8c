/*
 * Holds one stock item's summary row for a browse list as a serializable data contract, with plain
 * get/set properties that read and write their backing fields directly and apply no checks. Every
 * property is marked as a data member, so all twelve values are serialized, while unset strings
 * stay null and numeric values stay zero.
 */
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.Stock
{
    [DataContract]
    public class StockBrowseDTO : IMasterBrowseDTO
    {
        #region Private Members
        private string _Code;
        private string _Name;
        private string _DefaultWarehouse;
        /// <summary>
        /// FreeStock and UnitCost are non-nullable decimals, so an unset value reads as zero and
        /// cannot be told apart from a real zero.
        /// </summary>
        private decimal _FreeStock;
        private decimal _UnitCost;
        private string _Unit;
        private string _StockItemDescription;
        private string _ProductGroupCode;
        private string _Fulfilment;
        /// <summary>
        /// The tax code is held twice, as a string and as a short; setting one does not change the
        /// other, so code filling the row must set both.
        /// </summary>
        private string _DefaultTaxCode;
        private short _DefaultTaxCodeShort;
        private string _Status;
        #endregion

        /// <summary>
        /// Leaves every field at its default, so all values must be assigned through the properties
        /// afterwards.
        /// </summary>
        public StockBrowseDTO() { }

        /// <summary>
        /// Sets only code and name; the other ten fields keep their defaults until assigned.
        /// </summary>
        public StockBrowseDTO(string code, string name)
        {
            _Code = code;
            _Name = name;
        }

        [DataMember]
        public string Code
        {
            get { return _Code; }
            set { _Code = value; }
        }

        [DataMember]
        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }

        [DataMember]
        public string DefaultWarehouse
        {
            get { return _DefaultWarehouse; }
            set { _DefaultWarehouse = value; }
        }

        [DataMember]
        public decimal FreeStock
        {
            get { return _FreeStock; }
            set { _FreeStock = value; }
        }

        [DataMember]
        public decimal UnitCost
        {
            get { return _UnitCost; }
            set { _UnitCost = value; }
        }

        [DataMember]
        public string Unit
        {
            get { return _Unit; }
            set { _Unit = value; }
        }

        [DataMember]
        public string StockItemDescription
        {
            get { return _StockItemDescription; }
            set { _StockItemDescription = value; }
        }

        [DataMember]
        public string ProductGroupCode
        {
            get { return _ProductGroupCode; }
            set { _ProductGroupCode = value; }
        }

        [DataMember]
        public string Fulfilment
        {
            get { return _Fulfilment; }
            set { _Fulfilment = value; }
        }

        [DataMember]
        public string DefaultTaxCode
        {
            get { return _DefaultTaxCode; }
            set { _DefaultTaxCode = value; }
        }

        [DataMember]
        public short DefaultTaxCodeShort
        {
            get { return _DefaultTaxCodeShort; }
            set { _DefaultTaxCodeShort = value; }
        }

        [DataMember]
        public string Status
        {
            get { return _Status; }
            set { _Status = value; }
        }

    }
}
