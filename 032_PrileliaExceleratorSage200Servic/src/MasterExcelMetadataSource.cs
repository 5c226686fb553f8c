using System;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Excelerator.Sage200.Services
{
    /// <summary>
    /// Base of the master data layouts (customers, suppliers, stock): the record's Update Status
    /// range, then the module's own ranges.
    /// </summary>
    public abstract class MasterExcelMetadataSource<TMaster> : MetaDataSourceBase where TMaster : MasterDTO
    {
        protected MasterExcelMetadataSource(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc)
            : base(optionsConfigurationService, versionFunc)
        {
        }

        /// <summary>
        /// Whether the record ranges may hold blank cells (set before GetMetaData).
        /// </summary>
        public bool BlankRangesExist { get; set; }

        /// <summary>
        /// Overrides should call the base so the Update Status field is kept.
        /// </summary>
        protected virtual void DefineMasterMetadata(ExcelBasicMetaData metaData)
        {
            metaData.MetaDataFields.Add<TMaster>(x => x.UpdateStatus, HeadDetailInd.Account, "", "Update Status")
                .Tooltip = "This range will show the status of a record - new, update or invalid";
        }

        protected abstract void DefineModuleMetadata(ExcelBasicMetaData metaData);

        /// <summary>
        /// Master fields come before the module's, so Update Status is always first.
        /// </summary>
        public override ExcelBasicMetaData GetMetaData()
        {
            var metaData = new ExcelBasicMetaData();
            DefineMasterMetadata(metaData);
            DefineModuleMetadata(metaData);
            return metaData;
        }
    }
}
