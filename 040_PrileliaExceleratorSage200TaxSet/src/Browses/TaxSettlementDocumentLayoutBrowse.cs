/*
 * Sets up the shared document-layout browse for tax settlement documents. It passes the
 * TaxSettlement document type and the TaxSettlementLayout settings name to the base browse.
 */
using System.Windows;
using System.Windows.Controls;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.BaseBrowses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Types;


namespace Prilelia.Excelerator.Sage200.TaxSettlement.Browses
{
    /// <summary>
    /// browse
    /// </summary>
    public class TaxSettlementDocumentLayoutBrowse : DocumentLayoutBaseBrowse
    {
        /// <summary>
        /// ctor
        /// </summary>
        /// <param name="browseServiceParams"></param>
        public TaxSettlementDocumentLayoutBrowse(IBrowseServiceParams browseServiceParams)
            : base(browseServiceParams, DocumentTypeEnum.TaxSettlement, "TaxSettlementLayout")
        {
        }
        
        /// <summary>
        /// Form caption supplied to the base browse.
        /// </summary>
        protected override string FormCaption => "Tax Settlement";
    }
}
