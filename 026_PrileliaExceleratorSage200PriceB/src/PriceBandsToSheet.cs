using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Excelerator.Sage200.Types.PriceBands;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.Ranges;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;

namespace Prilelia.Excelerator.Sage200.PriceBands
{
    /// <summary>
    /// Writes price bands onto a side-by-side sheet, the reverse of PriceBandsLoader: band n goes
    /// into the n-th band block (its single-cell ranges from the band, its columns from the band's
    /// lines), and each stock item keeps one row across all bands.
    /// </summary>
    public class PriceBandsToSheet : IPriceBandsToSheet
    {
        private readonly IReadonlyRangeGroupStatusCache _rangeGroupStatusCache;
        private readonly ISpreadsheetIOAPI _spreadsheetIOAPI;
        private readonly Dictionary<string, int> _rowsByStockCode = new Dictionary<string, int>();

        public PriceBandsToSheet(IReadonlyRangeGroupStatusCache rangeGroupStatusCache, ISpreadsheetIOAPI spreadsheetIOAPI)
        {
            _rangeGroupStatusCache = rangeGroupStatusCache ?? throw new ArgumentNullException(nameof(rangeGroupStatusCache));
            _spreadsheetIOAPI = spreadsheetIOAPI ?? throw new ArgumentNullException(nameof(spreadsheetIOAPI));
        }

        /// <summary>
        /// Forgets the rows given to stock items, so the next bands start again from row 1.
        /// </summary>
        public void Reset()
        {
            _rowsByStockCode.Clear();
        }

        public void PutPriceBands(List<PriceBandsDTO> priceBands)
        {
            var index = 1;
            foreach (var priceBand in priceBands)
            {
                PutPriceBandsOnTheSheet(index++, priceBand);
            }
        }

        public void PutPriceBandsOnTheSheet(int index, PriceBandsDTO dto)
        {
            var statusList = _rangeGroupStatusCache.GetData().StatusList;
            // The blocks are grouped and counted as the loader reads them, so a band goes back to
            // the block it was read from.
            var bandRanges = statusList.GroupBy(r => r.PropertyName.Name.Split('.').First())
                .Where(g => g.Key.StartsWith(nameof(PriceBandsBaseDTO.MainPriceBand)))
                .ElementAtOrDefault(index - 1)?.ToList();
            if (bandRanges == null)
            {
                throw new ExceleratorException($"The sheet has no ranges for price band {index}.");
            }
            var productRanges = statusList.Where(r => !r.PropertyName.Name.StartsWith(nameof(PriceBandsBaseDTO.MainPriceBand))
                                                      && !r.PropertyName.Name.StartsWith("PriceBandCustomerList"));

            foreach (var range in bandRanges.Where(r => r.RangeSize == 1))
            {
                PutValue(1, range, typeof(PriceBandsDTO), dto);
            }

            var lineRanges = bandRanges.Concat(productRanges).Where(r => r.RangeSize > 1).ToList();
            foreach (var line in dto.PriceBandDetailList)
            {
                var row = RowOf(line);
                foreach (var range in lineRanges)
                {
                    PutValue(row, range, typeof(PriceBandsDetailDTO), line);
                }
            }
        }

        /// <summary>
        /// A stock item already written keeps its row; a line read from the sheet keeps the row it
        /// came from; any other item takes the next free row.
        /// </summary>
        private int RowOf(PriceBandsDetailDTO line)
        {
            var code = line.StockItemCode ?? string.Empty;
            if (!_rowsByStockCode.TryGetValue(code, out var row))
            {
                row = line.SourceId is int sourceRow && sourceRow > 0
                    ? sourceRow
                    : (_rowsByStockCode.Count == 0 ? 0 : _rowsByStockCode.Values.Max()) + 1;
                _rowsByStockCode[code] = row;
            }
            return row;
        }

        private void PutValue(int row, RangeStatus range, Type dtoType, object dto)
        {
            var property = PBPropertyCache.GetPropertyInfoForArray(range.PropertyName.Name, dtoType);
            if (property != null)
            {
                _spreadsheetIOAPI.PutValue(row, range.PropertyName.FullName(), property.GetValue(dto));
            }
        }
    }
}
