/*
 * Describes one unit of measure for a stock item as an IArrayElement. DTOField attributes give
 * each property its display label and, for some, a length or a NotEditable flag.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public class StockUnitUOM : IArrayElement
    {
        private string _UnitName;
        private double? _MultipleOfBaseUnit;
        private decimal? _UnitPrecision;
        private string _UseOwnPrice;
        private string _RatioDescripton;
        /// <summary>
        /// Position of this element within its array; ArrayOffset has no DataMember, so it is not
        /// serialized and must be set again after a payload is read.
        /// </summary>
        private int _ArrayOffset;
        private string _Type;

        public StockUnitUOM()
        {
        }

        [DataMember]
        [DTOField("Unit Name", Length = 20)]
        public string UnitName
        {
            get { return _UnitName; }
            set { _UnitName = value; }
        }

        [DataMember]
        [DTOField("Unit is made up of")]
        public double? MultipleOfBaseUnit
        {
            get { return _MultipleOfBaseUnit; }
            set { _MultipleOfBaseUnit = value; }
        }

        [DataMember]
        [DTOField("Precision", 5)]
        public decimal? UnitPrecision
        {
            get { return _UnitPrecision; }
            set { _UnitPrecision = value; }
        }

        [DataMember]
        [DTOField("Use Own Price(Y/N)?", Length = 1)]
        public string UseOwnPrice
        {
            get { return _UseOwnPrice; }
            set { _UseOwnPrice = value; }
        }

        [DataMember]
        [DTOField("Ratio Description", SpecialProperties = SpecialProperties.NotEditable)]
        public string RatioDescripton
        {
            get { return _RatioDescripton; }
            set { _RatioDescripton = value; }
        }

        public int ArrayOffset
        {
            get { return _ArrayOffset; }
            set { _ArrayOffset = value; }
        }

        [DataMember]
        [DTOField("Unit Type", SpecialProperties = SpecialProperties.NotEditable)]
        public string Type
        {
            get { return _Type; }
            set { _Type = value; }
        }
    }
}
