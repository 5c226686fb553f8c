/*
 * Runs the nominal reconciliation spreadsheet. Download opens the session browse. After a save,
 * the session number is read back from the saved object's custom values, written to the header row
 * and reported in the results list. On detail lines, the right-click menu offers Allocations,
 * Allocate and Unallocate. These fill or clear the allocated amount cells, or open an allocations
 * browse for one transaction. Each of these actions first calls ValidateRanges and stops if it
 * reports any problem.
 */
using Browses;
using Prilelia.DTO.Base.Core;
using Prilelia.Excelerator.Menu;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;
using Prilelia.Sage200.Finance.Types;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;

namespace Prilelia.Excelerator.Sage200.NominalReconciliation
{
    public class Excelerator : S200TransactionsExceleratorBase
    {
        private readonly NLReconSessionsBrowse _nlReconSessionsBrowse;
        private readonly INominalReconciliationAPI _nominalReconciliationAPI;
        private readonly IBrowseSettingsService _browseSettingsService;

        public Excelerator(IS200ExceleratorBaseServiceAggregate serviceAggregate, NLReconSessionsBrowse nlReconSessionsBrowse,  IBrowseSettingsService browseSettingsService) : base(serviceAggregate)
        {
            _nlReconSessionsBrowse = nlReconSessionsBrowse ?? throw new ArgumentNullException("nlReconSessionsBrowse");
            _browseSettingsService = browseSettingsService ?? throw new ArgumentNullException("browseSettingsService");

            // A soft cast of the base class's business API, so this is null when that API does not
            // implement the nominal reconciliation interface; only Allocations uses it, as the
            // browse proxy.
            _nominalReconciliationAPI = BusinessAPI as INominalReconciliationAPI;
        }

        public void Download()
        {
            try
            {
                // Any reported range problem ends the download before the browse opens.
                if (ValidateRanges().Any())
                {
                    return;
                }

                _nlReconSessionsBrowse.DisplayBrowse();

                HideProgress();
            }
            catch (Exception ex)
            {
                HandleAppException(ex);
            }
            finally
            {
                // Runs on success, on exception and on the early return above, so the progress
                // display is always hidden.
                HideProgress();
            }
        }

        protected override string HelpFileName => "Sage200Customer.html";

        protected override string ProgramName => "Sage200 Nominal Reconciliation";

        protected override bool AllowToSaveFileAfterPost => true;

        /// <summary>
        /// The session number is looked up under "New" first, then "Update". For example,
        /// CustomValues holding only {"Update": "17"} gives 17. If neither key is present, the
        /// dictionary lookup throws. A value that is not an integer makes int.Parse throw.
        /// </summary>
        protected int GetSessionId(IMainBusinessObject batchDTO)
        {
            NominalReconciliationBaseDTO newDTO = (NominalReconciliationBaseDTO)batchDTO;

            int session;
            if (newDTO.CustomValues.ContainsKey("New"))
            {
                session = int.Parse(newDTO.CustomValues["New"].ToString());
            }
            else
            {
                session = int.Parse(newDTO.CustomValues["Update"].ToString());
            }
            return session;
        }

        /// <summary>
        /// The reference used for a saved item is its session number as text.
        /// </summary>
        protected override string GetReference(IMainBusinessObject dto)
        {
            return GetSessionId(dto).ToString();
        }

        protected override void UpdateSheetAfterSave(IMainBusinessObject batchDTO)
        {
            NominalReconciliationBaseDTO newDTO = (NominalReconciliationBaseDTO)batchDTO;
            int session = GetSessionId(newDTO);
            // The header sits at offset 1, and writing the session number into its SessionID cell
            // ties the sheet to the saved session.
            SpreadsheetIOAPI.PutValue<NominalReconciliationDTO>(1, x => x.SessionID, session);

        }

        /// <summary>
        /// Options are added only when something is selected and the clicked field is at
        /// transaction level 2, the detail level. They are also skipped unless the allocated amount
        /// range covers more than one row. The names Allocations, Allocate and Unallocate match the
        /// public one-argument methods below.
        /// </summary>
        protected override void AddCustomRightClickOptions(ref List<RightClickContextMenuItem> menuItems, List<(int, int)> offsets, ExcelMetaDataField exMetaData, Prilelia.Excelerator.Types.Ranges.RangeStatus rngStatus)
        {
            if (offsets.Count > 0 && exMetaData.TransactionLevel == 2)
            {
                RangeGroupStatusCache.GetData().CheckRangeSizes(ExcelMetaDataCache.GetData()); // When a column is modified it can create inconsistent range sizes

                // Only check sizes on detains transaction
                if (RangeGroupStatusCache.GetData().StatusList[ExUtils.GetFullPropertyName<NominalReconciliationDetailDTO>(x => x.AllocatedAmount)].RangeSize > 1)
                {
                    // One Allocate or Unallocate entry is added per selected offset, so a
                    // multi-block selection adds several entries.
                    foreach ((int offset, int rangeSize) offsetItem in offsets)
                    {

                        int offset = offsetItem.offset;

                        double outstanding = GetAmountFromRange<NominalReconciliationDetailDTO>(offset, x => x.OutstandingAmount);
                        if (outstanding < 0)
                        {
                            // Outstanding is compared as a magnitude: -40 becomes 40.
                            outstanding *= -1;
                        }

                        // Allocations is offered only for a single selected block, and only while
                        // the outstanding magnitude is below debit plus credit. For example, debit
                        // 100, credit 0 and outstanding -40 give 40 < 100, so it is added.
                        if (offsets.Count == 1)
                        {
                            double debit = GetAmountFromRange<NominalReconciliationDetailDTO>(offsets[0].Item1, x => x.Debit);
                            double credit = GetAmountFromRange<NominalReconciliationDetailDTO>(offsets[0].Item1, x => x.Credit);

                            if (outstanding < (debit + credit))
                            {
                                menuItems.Add(new RightClickContextMenuItem("Allocations", "Allocations", "Allocations"));
                            }
                        }

                        // Add Unallocate if allocated value is not zero or empty
                        double allocated = GetAmountFromRange<NominalReconciliationDetailDTO>(offset, x => x.AllocatedAmount);

                        // Non-blank, non-zero allocated amounts offer Unallocate. Blank or
                        // unparseable cells read as 0 and offer Allocate.
                        if (Math.Abs(allocated) != 0)
                        {
                            menuItems.Add(new RightClickContextMenuItem("Unallocate", "Allocate", "Unallocate"));
                        }
                        else
                        {
                            menuItems.Add(new RightClickContextMenuItem("Allocate", "Allocate", "Allocate"));

                        }
                    }
                }

            }
        }

        public void Allocations(string value)
        {
            Allocations(value, "Allocate");
        }

        public void Allocate(string value)
        {          
            Allocate(value, "Allocate");            
        }

        public void Unallocate(string value)
        {
            Allocate(value, "Unallocate");
        }

        /// <summary>
        /// Reads a cell and returns it as a double. A null value, or text that double.TryParse
        /// rejects, gives 0. For example, "12.50" gives 12.5 and "" gives 0.
        /// </summary>
        private double GetAmountFromRange<TDTO>(int offset, Expression<Func<TDTO, object>> expression)
        {
            object debit = SpreadsheetIOAPI.GetValue<TDTO>(offset, expression);
            double parsed;
            if (debit != null && double.TryParse(debit.ToString(), out parsed))
            {
                return parsed;
            }

            return 0;
        }

        public void Allocate(string value, string allocType)
        {
            if (ValidateRanges().Any())
            {
                return;
            }

            BrowseAvailableForThisRange();
            // Each selected block is a start offset plus a row count. Rows offset, offset+1, …
            // offset+rangeSize-1 are all processed.
            foreach ((int offset, int rangeSize) offsetItem in OffsetsAndRowsSelected)
            {
                for (int i = 0; i < offsetItem.rangeSize; i++)
                {
                    int offset = offsetItem.offset + i;

                    // Add Allocations
                    if (allocType == "Unallocate")
                    {
                        // Unallocate clears the cell to an empty string rather than 0.
                        SpreadsheetIOAPI.PutValue<NominalReconciliationDetailDTO>(offset, x => x.AllocatedAmount, "");
                    }
                    else
                    {
                        string credit = SpreadsheetIOAPI.GetValue<NominalReconciliationDetailDTO>(offset, x => x.Credit)?.ToString();
                        double parsed;
                        double.TryParse((SpreadsheetIOAPI.GetValue<NominalReconciliationDetailDTO>(offset, x => x.OutstandingAmount).ToString()).ToString(), out parsed);
                        // Allocate writes the negated outstanding amount: outstanding 40 becomes
                        // -40. If the text does not parse, TryParse leaves 0, so 0 is written.
                        SpreadsheetIOAPI.PutValue<NominalReconciliationDetailDTO>(offset, x => x.AllocatedAmount, parsed * -1);
                    }
                }
            }
        }

        public void Allocations(string value, string allocType)
        {
            if (ValidateRanges().Any())
            {
                return;
            }
            BrowseAvailableForThisRange();

            // The nominal code comes from the header row at offset 1. Each part defaults to ""
            // when its cell has no value.
            NominalCodeDTO nominalCode = new NominalCodeDTO
            {
                AccountReference = SpreadsheetIOAPI.GetValue<NominalReconciliationDTO>(1, x => x.AccountReference, "").ToString(),
                CostCentre = SpreadsheetIOAPI.GetValue<NominalReconciliationDTO>(1, x => x.CostCentre, "").ToString(),
                Department = SpreadsheetIOAPI.GetValue<NominalReconciliationDTO>(1, x => x.Department, "").ToString(),
            };

            AllocationsBrowse allocationsBrowse = new AllocationsBrowse(new BrowseExceleratorBaseParams(_browseSettingsService, SpreadsheetIOAPI, RangeGroupStatusCache, EventPublisher), "NLReconciliationAllocations")
            {
                Proxy = _nominalReconciliationAPI,
                _nominalCodeDTO = nominalCode,
                CurrentRange = CurrentExcelMeta,
                TransactionIDs = new List<long> { long.Parse(SpreadsheetIOAPI.GetValue<NominalReconciliationDetailDTO>(OffsetInBrowseRange, x => x.TransactionID).ToString()) }
            };

            allocationsBrowse.DisplayBrowse();
        }

        protected override Prilelia.Excelerator.Types.Events.ResultsEvent CreateResultsListViewModelHelper(Prilelia.DTO.Base.Core.IMainBusinessObject result, bool isSaved)
        {
            List<string> headers = new List<string> { "Recon No", "Nominal Code" };
            // The nominal code column joins account, department and cost centre with hyphens. For
            // example, 4000, 1 and A give "4000-1-A".
            Func<NominalReconciliationDTO, System.Collections.IList> func = dto => new List<string> { dto.NominalReconciliationNumber.ToString(), $"{dto.AccountReference}-{dto.Department}-{dto.CostCentre}" };
            return CreateResultsListViewModelHelper(result, func, headers, "Reconciliation", isSaved);
        }
    }
}
