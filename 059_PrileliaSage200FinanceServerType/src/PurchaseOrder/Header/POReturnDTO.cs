/*
 * Models a purchase-order return header: two inherited fields are re-labelled as the return source
 * and returns number, and the header owns a lazily created list of return lines. It is meant to
 * sit in a POReturnsList. Its parent lookups go through that list to the owning POReturnBaseDTO,
 * and its line list points back at it.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header
{
    [DataContract] 
    public class POReturnDTO : PurchaseOrderDTOBase
    {
        public POReturnDTO() { }

        // Return From
        [DataMember]
        [DTOField("Return From", 20)]
		public override string SupplyFrom
		{
			get { return _SupplyFrom; }
			set { _SupplyFrom = value; }
		}
		private string _SupplyFrom;

        // Returns number
        [DataMember]
        [DTOField("Returns Number", 50)]
		public override string AccountDocumentNo
		{
			get { return _AccountDocumentNo; }
			set { _AccountDocumentNo = value; }
		}
		private string _AccountDocumentNo;
        
		// Purchase Order Detail List
		[DataMember]
		[DTOField("Purchase Order Detail Lines", SpecialProperties.Link)]
		public POReturnDetailList POReturnDetailList
		{
			// The first read creates an empty list already parented to this return. The getter
			// therefore never returns null, and later reads share that instance.
			get
			{
				if (_poReturnDetailList == null)
				{
					_poReturnDetailList = new POReturnDetailList(this);
				}
				return _poReturnDetailList;
			}
			set
			{
				_poReturnDetailList = value;
                _poReturnDetailList.SetParent(this);
			}
		}
		private POReturnDetailList _poReturnDetailList;

        [IgnoreDataMember]
		public POReturnBaseDTO POReturnBaseDTO
		{
			// Works only once this return sits in a list whose parent is a POReturnBaseDTO;
			// otherwise the ParentList access or the cast fails.
			get { return (POReturnBaseDTO) ParentList.Parent; }
		}

        public override POBaseDTOBase Parent
        {
            get { return POReturnBaseDTO; }
        }

        public override Prilelia.DTO.Base.Core.IChildrenList Children
        {
            get { return POReturnDetailList; }
            set { throw new System.NotImplementedException(); }
        }


        // Purchase Order No Reference
		[DataMember]
		[DTOField("Purchase Order Number (Header)", Length = 30, SpecialProperties = SpecialProperties.ReadOnly)]
		public string ReturnsPurchaseOrderNo
		{
			get { return _ReturnsPurchaseOrderNo; }
			set { _ReturnsPurchaseOrderNo = value; }
		}
		private string _ReturnsPurchaseOrderNo;
	}
}
