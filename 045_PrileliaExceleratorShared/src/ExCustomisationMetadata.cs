/*
 * Gives derived customisation classes a helper that builds a header-level ExcelBasicMetaDataField
 * for property name on DTO type T.
 */
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// Base for all customisaton metadata
    /// </summary>
    public abstract class ExCustomisationMetadata
    {
        /// <summary>
        /// Mirror download is always off. By default a blank range exists, there is no browse
        /// object and there are 0 decimal places.
        /// </summary>
        protected virtual ExcelBasicMetaDataField CreateExcelMetaDataField<T>(string name, string description, string displayGroup, bool blankRangeExist = true, IBrowse browseObject = null, int decimalPlaces = 0)
        {
            return new ExcelBasicMetaDataField()
            {
                PropertyName = new PropertyName()
                {
                    Name = name,
                    DTOType = typeof(T).Name,  
                },
                AddMirrorDownload = false,
                BlankRangeExists = blankRangeExist,
                DisplayGroup = displayGroup,
                Description = description,
                HeaderDetailIndicator = HeadDetailInd.Header,
                BrowseObject = browseObject,
                DecimalPlaces = decimalPlaces,
            };
        }

    }

}
