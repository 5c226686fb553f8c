/*
 * A customer data contract that owns one child list of delivery addresses, reachable directly or
 * through the Children override.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types.CustomerDeliveryAddress
{
    [DataContract]
    public class CustomerDeliveryAddressBaseDTO : ExtendedMainBusinessDTO
    {
        public CustomerDeliveryAddressBaseDTO()
        { }
        #region Children

        private CustomerDeliveryAddresList _customerDeliveryAddressList;

        [DataMember]
        [DTOField("Customer Delivery Addres", SpecialProperties.Child)]
        public CustomerDeliveryAddresList CustomerDeliveryAddressList
        {
            get
            {
                // The list is created on first read and bound to this object, so the getter never
                // returns null.
                if (_customerDeliveryAddressList == null)
                {
                    _customerDeliveryAddressList = new CustomerDeliveryAddresList(this);
                }
                return _customerDeliveryAddressList;
            }
            set
            {
                // An assigned list is re-parented to this object, so its parent always matches its
                // owner.
                _customerDeliveryAddressList = value;
                _customerDeliveryAddressList.SetParent(this);
            }
        }

        public override IChildrenList Children
        {
            get { return CustomerDeliveryAddressList; }
            // Setting Children throws NotImplementedException, so replace the addresses through
            // CustomerDeliveryAddressList instead.
            set { throw new NotImplementedException(); }
        }

        #endregion Children
    }
}
