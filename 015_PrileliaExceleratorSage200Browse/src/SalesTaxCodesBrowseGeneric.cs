/*
 * A tax code browse for sales codes, writing into spreadsheet rows of type T; everything comes
 * from the generic base, with the sales filter and its own settings file name.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public class SalesTaxCodesBrowseGeneric<T>  : TaxCodesBrowseBaseGeneric<T> where T : ITaxCode
    { 
        public SalesTaxCodesBrowseGeneric(IBrowseServiceParams aggregate) 
                : base(aggregate, "SalesTaxCodeBrowse", TaxCodeFilter.Sales)
        {
            // Replaces the base's default "Tax Codes" caption once the base constructor has set
            // it.
            this.Caption = "Sales Tax Codes";
        }
    }
}
