/*
 * Contract for adding opportunity metadata to Excel metadata under a given parent header.
 */
using Prilelia.Excelerator.Types.MetaData;

namespace Prilelia.Excelerator.Sage200.Types.Interfaces
{
    public interface IOpportunityMetaData
    {
        void AddOpportunityMetaData(ExcelBasicMetaData metaData, string parentHeader);
    }
}
