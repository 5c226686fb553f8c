/*
 * Reports whether any detail-level metadata entry has a matching property in the cached range
 * status, so callers know if detail ranges are present.
 */
using Prilelia.API.Types.MetaData;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.Types.Ranges;
using System.Linq;

namespace Prilelia.Excelerator.Sage200.Services.Ledger
{
	public class RangeStatusFunctions
	{
		public static bool DetailRangesExist(IReadonlyExcelMetaDataCache metaDataCache, IReadonlyRangeGroupStatusCache rangeGroupStatusCache)
		{
            var metaData = metaDataCache.GetData();
            var rngStatusDTO = rangeGroupStatusCache.GetData();

			// Any stops at the first match, and empty metadata gives false.
			return metaData.Any(x=>x.TransactionLevel == TransactionLevel.Detail && rngStatusDTO.PropertyExists(x.PropertyName));
		}
	}
}
