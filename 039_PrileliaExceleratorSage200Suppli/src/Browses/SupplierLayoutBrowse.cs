/*
 * Gives supplier reports their layout picker by passing the SupplierReport document type and the
 * "Supplier" label to the shared document layout browse, with its own form caption.
 */
using Prilelia.Excelerator.Sage200.Browses.BaseBrowses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.Suppliers.Browses
{
    public class SupplierLayoutBrowse : DocumentLayoutBaseBrowse
    {
        public SupplierLayoutBrowse(IBrowseServiceParams browseServiceParams)
            : base(browseServiceParams, DocumentTypeEnum.SupplierReport, "Supplier")
        {
        }

        protected override string FormCaption => "Suppliers Layouts";
    }
}
