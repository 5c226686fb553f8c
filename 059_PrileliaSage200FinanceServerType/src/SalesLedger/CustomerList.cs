/*
 * Serializable collection of CustomerDTO items that can be tied to a CustomerBaseDTO owner; the
 * protected parameterless constructor keeps outside code from creating an ownerless list.
 */
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using System.Runtime.Serialization;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;

namespace Prilelia.Sage200.Finance.Server.Types.SalesLedger
{
        [CollectionDataContract]
        public class CustomerList : BusinessListBase<CustomerDTO>
        {
            protected CustomerList() { }

            public CustomerList(CustomerBaseDTO parent)
            {
                SetParent(parent);
            }
        }
}
