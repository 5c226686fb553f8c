/*
 * A tax code browse that writes the chosen code into three fields of a spreadsheet row of type
 * TDTO: its name goes into TaxCode, its code into TaxCodeShort and its rate into TaxRate. Fetching
 * and listing are left to the base.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public class TaxCodesBrowseBaseGeneric<TDTO> : TaxCodesBrowseBaseNew where TDTO : ITaxCode
    {

        public TaxCodesBrowseBaseGeneric(IBrowseServiceParams aggregate, string settingsFileName, TaxCodeFilter taxCodeFilter) 
                  : base(aggregate, settingsFileName, taxCodeFilter)
        {

        }


        protected override void CopyResult(int lineIndex, object resultSet)
        {
            // The base hands back an untyped object; anything other than a TaxCodeDTO becomes null
            // here, and dto.Code below then throws NullReferenceException.
            TaxCodeDTO dto = resultSet as TaxCodeDTO;
            // Virtual, so a subclass can change what goes into TaxCode, while the short code and
            // rate below are always written.
            PopulateTaxCode(lineIndex, dto);
            base.SpreadsheetIOAPI.PutValue<TDTO>(lineIndex, x => ((ITaxCode)x).TaxCodeShort, dto.Code);
            // Rate is cast to double? so that it matches the type of the TaxRate property.
            base.SpreadsheetIOAPI.PutValue<TDTO>(lineIndex, x => ((ITaxCode)x).TaxRate, (double?)dto.Rate);
        }

        protected virtual void PopulateTaxCode(int useIndex, TaxCodeDTO resultSet) 
        {
            base.SpreadsheetIOAPI.PutValue<TDTO>(useIndex, x => ((ITaxCode)x).TaxCode, resultSet.Name);
        }

    }
}
