/*
 * Links one stock item, by code and description, to a Discount as a serializable data contract.
 * The Discount stays null, and serializes as null, until it is assigned.
 */
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract()]
    public class StockItemDiscount
    {
        private string _StockCode;
        private string _Description;
        private Discount _Discount;

        [DataMember()]
        public string StockCode
        {
            get { return _StockCode; }
            set { _StockCode = value; }
        }

        [DataMember()]
        public string Description
        {
            get { return _Description; }
            set { _Description = value; }
        }

        [DataMember()]
        public Discount Discount
        {
            get { return _Discount; }
            set { _Discount = value; }
        }

        public StockItemDiscount()
        {

        }
    }

}
