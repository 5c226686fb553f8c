/*
 * Gives a master DTO its child list of stock items, which is created on first use and also exposed
 * through the base class's Children property.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    public class StockBaseDto : global::Prilelia.Sage200.Server.Types.MasterBaseDTO
    {
        private StockList _stockList;

        public StockBaseDto()
        {
        }

        [DataMember]
        [DTOField("Stock  Items", SpecialProperties.ChildList)]
        public StockList StockList
        {
            get
            {
                // Creating the list on first read means StockList never returns null, even after
                // Children was set to null.
                if (_stockList == null)
                {
                    _stockList = new StockList(this);
                }
                return _stockList;
            }
        }

        public override IChildrenList Children
        {
            get { return StockList; }
            // A value that is not a StockList throws InvalidCastException, while null is accepted
            // and later reads create a new empty list.
            set { _stockList = (StockList)value; }
        }
    }
}
