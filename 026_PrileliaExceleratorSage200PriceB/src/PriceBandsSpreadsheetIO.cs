/*
 * Declares PriceBandsSpreadsheetIO as a public class with no members of its own, so an instance
 * offers only what it inherits from object.
 */
using Prilelia.Sage200.Finance.Data.PriceBooks;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.API.Types.PriceBooks;
using Prilelia.API.Types.JobException;
using Prilelia.Excelerator.Shared;
using Prilelia.Excelerator.SmartXLUI.Forms;
using Prilelia.Sage200.Finance.Data;
using System.Windows;
using Prilelia.Sage200.Finance.Data.Stock;
using Prilelia.Sage200.Finance.Server.Types.Mapping;
using Prilelia.Wpf.Services;
using Prilelia.API.Types.Base;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.PriceBands
{
    public class PriceBandsSpreadsheetIO
    {
    }
}
