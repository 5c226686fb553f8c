using Autofac.Events;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.Printing;

namespace Prilelia.Excelerator.Sage200.StockTransfers;

/// <summary>
/// What the stock transfer print gets from the container: the event publisher, the sheet, the
/// module's sheet service and the item selection browse.
/// </summary>
public interface IItemPrintParams
{
    IEventPublisher EventPublisher { get; }

    ISpreadsheetIOAPI SpreadsheetIoApi { get; }

    ExceleratorServicesBase ExceleratorServicesBase { get; }

    PrintItemSelection PrintItemSelection { get; }
}
