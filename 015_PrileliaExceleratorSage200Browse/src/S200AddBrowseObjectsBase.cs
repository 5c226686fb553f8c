using System;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.MetaData;

namespace Prilelia.Excelerator.Sage200.Browses
{
    /// <summary>
    /// This Provides all that's mandatory for the S200Browses for adding browse objects
    /// </summary>
    public abstract class S200AddBrowseObjectsBase : AddBrowseObjectsBase
    {
        private readonly IBrowseCompany _browseCompany;
        protected readonly IDateBrowse DateBrowse;
        protected readonly IYesNoBrowse YesNoBrowse;

        protected S200AddBrowseObjectsBase(IS200AddBrowseObjectsParams objectsParams) : base(
            objectsParams.ExcelMetaDataCache)
        {
            if (objectsParams == null) throw new ArgumentNullException(nameof(objectsParams));
            _browseCompany = objectsParams.BrowseCompany;
            DateBrowse = objectsParams.DateBrowse;
            YesNoBrowse = objectsParams.YesNoBrowse;
        }

        /// <summary>
        /// Maps a property to a browse factory: company properties get the single injected company
        /// browse, and everything else falls through to the base selection.
        /// </summary>
        protected override Func<IBrowse> SelectBrowseObject(ExcelMetaDataDTO exMetaData, string fullPropertyName)
        {
            //get metadata field first
            var metFields = exMetaData[fullPropertyName];
            // The metadata indexer lookup comes first because only the field's IsCompanyProperty
            // flag decides the branch.
            var isCompany = metFields.IsCompanyProperty;

            if (isCompany)
                return () => _browseCompany;

            return base.SelectBrowseObject(exMetaData, fullPropertyName);
        }
    }
}
