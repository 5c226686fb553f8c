using Prilelia.Excelerator.Sage200.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Browses.SOP
{
    public partial class ProjectCodesBrowse<TDetail, THeader>
    {
        /// <summary>
        /// Sales order lines keep their project code in SupplierProjectAccountingDTO.
        /// </summary>
        public ProjectCodesBrowse(IBrowseServiceParams browseServiceParams)
            : base(browseServiceParams, "SOP", x => x.SupplierProjectAccountingDTO)
        {
        }
    }
}
