/*
 * Factory that builds a SpreadsheetIOAPI for a pair of metadata source types.
 */
using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Core
{
    public interface ISpreadsheetIOAPIFactory
    {
        /// <summary>
        /// The new() constraints let implementations instantiate both source types themselves.
        /// </summary>
        SpreadsheetIOAPI Create<TMDS, TExMDS>()
            where TMDS : IMetaDataSource, new()
            where TExMDS : IExcelMetaDataSource, new();
    }
}
