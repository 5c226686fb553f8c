/*
 * Specialises the document-layout browse for customers: the constructor passes the service
 * parameters on with the Customer document type and the name "Customer", and the caption is fixed
 * to "Customers Layouts".
 */
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Browses.BaseBrowses;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Ranges;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.Customers.Browses
{
    public class CustomerLayoutBrowse : DocumentLayoutBaseBrowse
    {
        public CustomerLayoutBrowse(Types.Browse.IBrowseServiceParams browseServiceParams)
            : base(browseServiceParams, DocumentTypeEnum.Customer, "Customer")
        {
        }

        protected override string FormCaption
        {
            get
            {
                return "Customers Layouts";
            }
        }
    }
}
