/*
 * Reads one trader's outstanding credit and debit entries for allocation. The ledger subclass
 * supplies the allocation adjustment for the account and the DTO type for each row.
 * GetTraderCreditDebitEntries chooses the credit list, the debit list or both from a flag value.
 * For each list it applies the unique reference filter, then GetEntries walks the entries and
 * PopulateAllocationDetails maps each one. Cancellation sets WasCancelled on the args: before any
 * list is read the result is null, and during a walk it is partial. An enum lookup is cached per
 * instance on first use.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Utility;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.TradeLedger;

namespace Prilelia.Sage200.Finance.Server.LedgerInvoice.Allocation
{
    public abstract class LedgerAllocationSDAO : SageDAOBase, ILedgerAllocationSDAO
    {
        private Dictionary<string, EnumItemDTO> _tradingAccountTypesEnumVal;

        protected abstract TradingAllocationAdjustment GetAdjustment(string account);
        protected abstract AllocationDetailDTO CreateAllocationDetailDTO();

        protected LedgerAllocationSDAO(IDAOServiceAggregate daoServiceAggregate)
            : base(daoServiceAggregate)
        {

        }

        public LedgerAllocationCreditDebitDTO GetTraderCreditDebitEntries(TaskServiceArgs dataArgs)
        {
            // A null or a different args type fails here, before any Sage object is created.
            var entriesDataArgs = dataArgs as AllocationGetDataArgs;
            if (entriesDataArgs == null)
                throw new Exception("Invalid dataArgs parameter passed to GetTraderCreditDebitEntries");

            var traderDebitCreditEntriesDTO = new LedgerAllocationCreditDebitDTO();
            var allocObj = GetAdjustment(entriesDataArgs.Account);

            // These local functions run only when called further down. By then the filter and Find
            // have already run on the matching list.
            List<AllocationDetailDTO> getCreditEntries()
            {
                var entries = allocObj.CreditEntries;
                return GetEntries(ref entries, (AllocationGetDataArgs)dataArgs);
            }

            List<AllocationDetailDTO> getDebitEntries()
            {
                var entries = allocObj.DebitEntries;
                return GetEntries(ref entries, (AllocationGetDataArgs)dataArgs);
            }

            // GetAdjustment has already loaded the trader at this point, so a cancelled call still
            // pays for that lookup.
            if (dataArgs.Token.IsCancellationRequested)
            {
                dataArgs.WasCancelled = true;
                return null;
            }

            traderDebitCreditEntriesDTO.AccountReference = allocObj.Trader.Reference;
            traderDebitCreditEntriesDTO.AcccountName = allocObj.Trader.Name;

            // This is a flags check. A value holding both Credits and Debits fills both lists, and
            // a value holding neither returns only the account reference and name.
            if (entriesDataArgs.CreateOrDebits.HasFlag(CreditsOrDebitsEnum.Credits))
            {
                // Find runs only when AddUniqueReferenceFilter returns true. Otherwise the entries
                // are enumerated as they stand.
                if (allocObj.CreditEntries.AddUniqueReferenceFilter())
                    allocObj.CreditEntries.Find();
                traderDebitCreditEntriesDTO.CreditEntries.AddRange(getCreditEntries());
            }
            if (entriesDataArgs.CreateOrDebits.HasFlag(CreditsOrDebitsEnum.Debits))
            {
                if (allocObj.DebitEntries.AddUniqueReferenceFilter())
                    allocObj.DebitEntries.Find();
                traderDebitCreditEntriesDTO.DebitEntries.AddRange(getDebitEntries());
            }
            return traderDebitCreditEntriesDTO;
        }

        /// <summary>
        /// Not implemented: no browse reads tax settlement rows through the allocation DAO.
        /// </summary>
        public virtual List<object> TaxSettlementByFieldsAsObjects(BrowseGetDataArgs dataArgs)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// The rows keep the Sage enumeration order. A null DTO from PopulateAllocationDetails
        /// drops that row.
        /// </summary>
        private List<AllocationDetailDTO> GetEntries(ref TradingAllocationEntryViews entries, AllocationGetDataArgs dataArgs)
        {
            var allocationDetailDTOItems = new List<AllocationDetailDTO>();

            foreach (TradingAllocationEntryView entry in entries)
            {
                // When cancellation arrives mid-walk, the rows gathered so far are still returned
                // and added by the caller.
                if (dataArgs.Token.IsCancellationRequested)
                {
                    dataArgs.WasCancelled = true;
                    break;
                }
                if (dataArgs.ExcludeQueriedItems && entry.IsQueried)
                    continue;

                AllocationDetailDTO dto = PopulateAllocationDetails(CreateAllocationDetailDTO(), entry, dataArgs);
                if (dto != null)
                    allocationDetailDTOItems.Add(dto);
            }
            return allocationDetailDTOItems;
        }

        protected virtual AllocationDetailDTO PopulateAllocationDetails(AllocationDetailDTO dto,
            TradingAllocationEntryView entry, AllocationGetDataArgs dataArgs)
        {
            // Built once per instance. ToDictionary throws if two enum items share an EnumName.
            if (_tradingAccountTypesEnumVal == null)
            {
                IEnumerable<EnumItemDTO> tradingTypes = Utility.GetEnumData(new EnumFilterArg(typeof(TradingAccountEntryTypeEnum))
                {
                    EnumType = typeof(TradingAccountEntryTypeEnum)
                });

                _tradingAccountTypesEnumVal = tradingTypes.ToDictionary(v => v.EnumName);
            }

            dto.Type = entry.EntryTypeString;
            dto.TransactionDate = entry.InstrumentDate;
            dto.DueDate = entry.DueDate;
            dto.Reference = entry.InstrumentNo;
            dto.SecondReference = entry.SecondReferenceNo;
            // With AbsoluteValues set, a signed value such as -120.50 is reported as 120.50.
            // Outstanding uses Math.Abs in the same way.
            dto.Value = dataArgs.AbsoluteValues ? (decimal?)entry.AbsoluteDocumentGrossValue : (decimal?)entry.DocumentGrossValue;
            dto.Outstanding = dataArgs.AbsoluteValues
                ? (decimal?)Math.Abs(entry.DocumentOutstandingValue)
                : (decimal?)entry.DocumentOutstandingValue;
            dto.Discount = dataArgs.AbsoluteValues ? (decimal?)entry.AbsoluteDocumentDiscountValue : (decimal?)entry.DocumentDiscountValue;
            dto.DiscountDue = entry.DiscountDueDate;
            dto.Query = entry.Queried;
            // The enum name loses "DocumentStatus", and then "Blank" becomes "Unallocated". For
            // example, "DocumentStatusBlank" turns into "Unallocated". An undefined value makes
            // GetName return null, and Replace then throws.
            dto.Status = Enum.GetName(typeof(AllocationStatusEnum), entry.AllocateThisTimeHelper.DocumentStatus).Replace("DocumentStatus", string.Empty).Replace("Blank", "Unallocated");
            // When the field is absent, URN keeps the default value of the new DTO.
            if (entry.Fields.ContainsKey("UniqueReferenceNumber"))
                dto.URN = entry.Fields["UniqueReferenceNumber"].GetInt64();

            return dto;
        }

        private string CreateKey(AllocationDetailDTO dto)
        {
            // The date is written as ddMMyyyy. A null TransactionDate throws on Value.
            return $"{dto.Type}{dto.Reference.PrileliaEmpty()}{dto.SecondReference.PrileliaEmpty()}{dto.Status}{dto.TransactionDate.Value.Date:ddMMyyyy}";
        }
    }
}
