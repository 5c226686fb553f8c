/*
 * Writes a list of downloaded master records onto the sheet one row at a time, scanning down the
 * key column. The key range must be present in the cached range-group status, or the write fails
 * at once. When rows run out, the user is told and the rest of the list is dropped.
 */
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Server.Types;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Services.Master
{
    public abstract class MasterExceleratorServices<TDTO> : ExceleratorServicesBase where TDTO : MasterDTO
    {
        /// <summary>
        /// Read-only view of which ranges exist on the sheet; it is used to check that the key
        /// column is present before any row is counted.
        /// </summary>
        protected readonly IReadonlyRangeGroupStatusCache _rangeGroupStatusCache;

        protected MasterExceleratorServices(IExceleratorServicesBaseParams servicesBaseParams) : base(servicesBaseParams)
        {
            _rangeGroupStatusCache = servicesBaseParams.RangeGroupStatusCache;
        }

        public void PutDataToSheet(List<TDTO> downloadData, int startIndex, bool isFromDownload)
        {
            // The row cursor is shared across all items, so each item's search starts where the
            // previous one stopped.
            var rIndex = startIndex;

            int count;
            var keyField = SpreadsheetIOAPI.GetKeyRange();
            if (_rangeGroupStatusCache.GetData().PropertyExists(keyField.PropertyName))
                count = SpreadsheetIOAPI.GetRowCount(keyField.PropertyName);
            else
                throw new System.Exception($"Key range {keyField.PropertyName} is missing from the sheet");

            bool done;
            // On a download, rows whose key cell already has a value are skipped. For example,
            // with rows 2 and 3 filled and startIndex 2, the first item is handed row 4. When the
            // write is not from a download, every row is overwritten in turn.
            foreach (var item in downloadData)
            {
                // This reset matters when the inner loop never runs (rIndex already past count):
                // done stays false and the out-of-rows message is shown.
                done = false;
                while (rIndex <= count)
                {
                    done = false;
                    var cellValue = SpreadsheetIOAPI.GetValue(rIndex, keyField)?.ToString();
                    var valid = true;
                    if (string.IsNullOrEmpty(cellValue) || !isFromDownload)
                    {
                        valid = PutItemOnSheet(item, ref rIndex);
                        done = true;
                    }

                    // If PutItemOnSheet reports failure, the cursor is not advanced. The next item
                    // is then offered the row index as PutItemOnSheet left it.
                    if (valid)
                        rIndex++;

                    if (done)
                        break;
                }
                if (done) continue;
                HideProgress();
                EventPublisher.Publish(new DisplayConfirmationEvent("There are not enough rows to download"));
                break;
            }
        }

        /// <summary>
        /// Subclasses can override this to write an item differently. The row index is passed by
        /// reference so the writer can move it, and the returned flag decides whether the caller
        /// advances a row.
        /// </summary>
        public virtual bool PutItemOnSheet(MasterDTO item, ref int rowIndex)
        {
            return SpreadsheetIOAPI.PutDTOToSheet(item, ref rowIndex);
        }
    }
}
