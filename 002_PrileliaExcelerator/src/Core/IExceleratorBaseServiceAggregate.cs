/*
 * Gathers the spreadsheet, file-save, cache, event, business and options services into one
 * interface, each as a read-write property, so a caller can supply or replace any of them after
 * the object exists.
 */
using Autofac.Events;

namespace Prilelia.Excelerator.Core
{
    public interface IExceleratorBaseServiceAggregate
    {
        Prilelia.Excelerator.Types.Interfaces.ISpreadsheetAPI SpreadsheetAPI { get; set; }
        Prilelia.Excelerator.Types.Interfaces.IFileSaveProvider FileSaveProvider { get; set; }
        Prilelia.Excelerator.Types.Interfaces.ISpreadsheetIOAPI SpreadsheetIOAPI { get; set; }
        Prilelia.Excelerator.Types.Interfaces.IRangeGroupStatusCache RangeGroupStatusCache { get; set; }
        Prilelia.Excelerator.Types.Interfaces.IExcelMetaDataCache ExcelMetaDataCache { get; set; }
        Prilelia.Excelerator.Types.Interfaces.ICompanyNameProvider CompanyNameProvider { get; set; }
        Prilelia.Excelerator.Types.Interfaces.IAddExcelBrowseMetaData AddExcelBrowseMetaData { get; set; }
        Autofac.Events.IEventPublisher EventPublisher { get; set; }
        Prilelia.Excelerator.Core.ExceleratorServicesBase ExceleratorServicesBase { get; set; }
        /// <summary>
        /// This is the only member typed from the Prilelia.API namespace rather than
        /// Prilelia.Excelerator, and it is read-write like the rest.
        /// </summary>
        Prilelia.API.Types.Interfaces.IBusinessAPI BusinessAPI { get; set; }

        Prilelia.Excelerator.Types.Interfaces.IOptionsConfigurationService OptionsConfigurationService { get; set; }

        Prilelia.Excelerator.Core.RangeStatusValidator RangeStatusValidator { get; set; }
    }

}
