/*
 * A tax code browse for purchase codes, writing into spreadsheet rows of type T; everything comes
 * from the generic base, with the purchase filter and its own settings file name.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public class PurchaseTaxCodesBrowseGeneric<T> : TaxCodesBrowseBaseGeneric<T> where T : ITaxCode
    {
        public PurchaseTaxCodesBrowseGeneric(IBrowseServiceParams aggregate)
                : base(aggregate,"PurchaseTaxCodeBrowse", TaxCodeFilter.Purchases)
        {
            // Set after the base constructor, so this replaces the base's "Tax Codes" caption.
            this.Caption = "Purchase Tax Codes";
        }
    }
}
