/*
 * Groups the shared dependencies into one settable set: options configuration, spreadsheet IO, the
 * range-group status and Excel metadata caches, an event publisher, the business API and a range
 * status validator. Because every member has both getter and setter, whoever builds an
 * implementation can assign or replace each dependency afterwards.
 */
using Autofac.Events;
using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator.Types.Interfaces;
namespace Prilelia.Excelerator.Core
{
    public interface IExceleratorServicesBaseParams
    {
        IOptionsConfigurationService OptionsConfigurationService
        {
            get;
            set;
        }

        ISpreadsheetIOAPI SpreadsheetIOAPI
        {
            get;
            set;
        }

        /// <summary>
        /// Both caches are typed through their read-only interfaces, so holders of these params see
        /// only what those interfaces expose.
        /// </summary>
        IReadonlyRangeGroupStatusCache RangeGroupStatusCache
        {
            get;
            set;
        }

        IReadonlyExcelMetaDataCache ExcelMetaDataCache
        {
            get;
            set;
        }

        /// <summary>
        /// The publisher type comes from the Autofac.Events namespace imported above.
        /// </summary>
        IEventPublisher EventPublisher
        {
            get;
            set;
        }

        /// <summary>
        /// The full qualification pins this to the Prilelia.API interface, whatever else the
        /// imported namespaces declare.
        /// </summary>
        Prilelia.API.Types.Interfaces.IBusinessAPI BusinessAPI
        {
            get;
            set;
        }

        RangeStatusValidator RangeStatusValidator
        {
            get;
            set;
        }

    }
}
