using Autofac.Events;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.Printing;

namespace Prilelia.Excelerator.Sage200.Finance.Printing
{
    /// <summary>
    /// What a document layout item print gets from the container: the layout browse, the sheet,
    /// the module's sheet service and the item selection browse.
    /// </summary>
    public interface IDocumentLayoutItemPrintParams
    {
        IEventPublisher EventPublisher { get; }

        IDocumentLayoutBrowse DocumentLayoutBrowse { get; }

        ISpreadsheetIOAPI SpreadsheetIoApi { get; }

        ExceleratorServicesBase ExceleratorServicesBase { get; }

        PrintItemSelection PrintItemSelection { get; }
    }
}
