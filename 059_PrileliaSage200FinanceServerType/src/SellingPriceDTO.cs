/*
 * Holds one selling price entry as plain get/set properties over private fields, with no logic or
 * validation; price band name, the UseStandard value, price and currency carry [DataMember], while
 * ArrayOffset and the linked StockDto do not.
 */
using Prilelia.Sage200.Server.Types;
using System.Runtime.Serialization;
using Prilelia.DTO.Base;

namespace Prilelia.Sage200.Finance.Server.Types
{
    public class SellingPriceDTO : ExtendedMainBusinessDTO, IArrayElement
    {
        private string _PriceBandName;
        private string _UseStandard;
        private double _Price;
        private string _Currency;
        private int _ArrayOffset;
        private StockDto _Stock;

        [DataMember]
        public string PriceBandName { get { return _PriceBandName; } set { _PriceBandName = value; } }
        [DataMember]
        public string UseStandard { get { return _UseStandard; } set { _UseStandard = value; } }
        [DataMember]
        public double Price { get { return _Price; } set { _Price = value; } }
        [DataMember]
        public string Currency { get { return _Currency; } set { _Currency = value; } }
        /// <summary>
        /// Like Stock below, this has no [DataMember] attribute, so it is not among the marked data
        /// members.
        /// </summary>
        public int ArrayOffset { get { return _ArrayOffset; } set { _ArrayOffset = value; } }
        public StockDto Stock { get { return _Stock; } set { _Stock = value; } }
    }
}
