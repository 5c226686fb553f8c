/*
 * Root DTO for customers, owning a CustomerList that is created on first read, re-parented on
 * assignment and returned as Children.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.SalesLedger
{
    [DataContract]
    public class CustomerBaseDTO : TraderBaseDTO
    {
        public CustomerBaseDTO()
        { }

        [DataMember]
        [DTOField("Customers", SpecialProperties.Link)]
        public CustomerList CustomerList
        {
            get
            {
                if (_customerList == null)
                {
                    _customerList = new CustomerList(this);
                }
                return _customerList;
            }
            set
            {
                // A null value fails here, as SetParent is called on it straight away.
                _customerList = value;
                _customerList.SetParent(this);
            }
        }
        CustomerList _customerList;

        /// <summary>
        /// Reading Children goes through CustomerList, so it never yields null and creates the list
        /// if needed.
        /// </summary>
        public override IChildrenList Children
        {
            get { return this.CustomerList; }
            set { /* do not change the child when setting */ }
        }
    }
}
