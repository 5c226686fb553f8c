/*
 * Spreadsheet browses for picking ledger allocation detail rows or code-and-name items, each
 * writing the chosen values back into the sheet row being filled. AllocationDetails gets its rows
 * and field metadata from delegates passed to the base class, and copies each picked detail field
 * by field into the given row. The two code-and-name bases build their display columns in
 * ConfigureBrowse, after making sure an item source exists, and guard that step with a flag so
 * columns are added once. One reads captions and visibility from a CodeAndNameBrowseDTO, the other
 * from overridable properties.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Types;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Wpf.ViewModels;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Prilelia.Excelerator.Types.Events;

namespace Prilelia.Excelerator.Sage200.Browses
{
    /// <summary>
    /// Metadata-driven browse over allocation detail rows, generic over header and detail DTO types
    /// so that ledger-specific subclasses can share the copy and field logic.
    /// </summary>
    public class AllocationDetails<THeader, TDetail> : UI.BrowseCore.BrowseMetadataFeedBased
        where THeader : TraderAllocationBaseDTO
        where TDetail : AllocationDetailDTO
    {
        public AllocationDetails(Func<BrowseGetDataArgs, List<object>> getDataFunc, Func<List<BrowseMetadata>> metadataFunc,
            Prilelia.Excelerator.Types.Browse.IBrowseExceleratorBaseParams browseExceleratorBaseParams)
            : base(getDataFunc, metadataFunc, browseExceleratorBaseParams, "AllocationDetails")
        {
        }

        public Func<string> GetTrader { get; set; }
        public Func<bool> IsSingleColumnAllocation { get; set; }

        /// <summary>
        /// Multi-selection is on by default, so a user can pick several allocation rows at once.
        /// </summary>
        protected override bool DefaultMultiSelection => true;

        /// <summary>
        /// Casts the picked row to TDetail, so a row of any other type throws an
        /// InvalidCastException. Monetary fields are converted to nullable double before being
        /// written into the row at useIndex.
        /// </summary>
        protected override void CopyResult(int useIndex, object resultSet)
        {
            var d = (TDetail)resultSet;
            SpreadsheetIOAPI.PutValue<TDetail>(useIndex, x => x.URN, d.URN);
            SpreadsheetIOAPI.PutValue<TDetail>(useIndex, x => x.Reference, d.Reference);
            SpreadsheetIOAPI.PutValue<TDetail>(useIndex, x => x.SecondReference, d.SecondReference);
            SpreadsheetIOAPI.PutValue<TDetail>(useIndex, x => x.Value, (double?)d.Value);
            SpreadsheetIOAPI.PutValue<TDetail>(useIndex, x => x.Outstanding, (double?)d.Outstanding);
            SpreadsheetIOAPI.PutValue<TDetail>(useIndex, x => x.Query, d.Query);
            SpreadsheetIOAPI.PutValue<TDetail>(useIndex, x => x.Discount, (double?)d.Discount);
            SpreadsheetIOAPI.PutValue<TDetail>(useIndex, x => x.DiscountDue, d.DiscountDue);
            SpreadsheetIOAPI.PutValue<TDetail>(useIndex, x => x.DueDate, d.DueDate);
            SpreadsheetIOAPI.PutValue<TDetail>(useIndex, x => x.Status, d.Status);
            SpreadsheetIOAPI.PutValue<TDetail>(useIndex, x => x.TransactionDate, d.TransactionDate);
            SpreadsheetIOAPI.PutValue<TDetail>(useIndex, x => x.Type, d.Type);
        }

        /// <summary>
        /// Builds a map from field name to column number and passes it with allFields to
        /// SetDefaultFieldsToList. The counter starts at 1 and is passed by reference, so the order
        /// of the calls sets the column order.
        /// </summary>
        private IDictionary<string, int> SetBrowseDefaultFields(bool showType, IEnumerable<BrowseMetadata> allFields)
        {
            int iColumnCount = 1;
            var dFieldDictionary = new Dictionary<string, int>();
            // Type is added only when showType is true, and it then comes before URN.
            if (showType)
                AddToFieldDictionary(ref dFieldDictionary, nameof(AllocationDetailDTO.Type), ref iColumnCount);
            AddToFieldDictionary(ref dFieldDictionary, nameof(AllocationDetailDTO.URN), ref iColumnCount);
            AddToFieldDictionary(ref dFieldDictionary, nameof(AllocationDetailDTO.Reference), ref iColumnCount);
            AddToFieldDictionary(ref dFieldDictionary, nameof(AllocationDetailDTO.SecondReference), ref iColumnCount);
            AddToFieldDictionary(ref dFieldDictionary, nameof(AllocationDetailDTO.Value), ref iColumnCount);
            AddToFieldDictionary(ref dFieldDictionary, nameof(AllocationDetailDTO.Outstanding), ref iColumnCount);
            AddToFieldDictionary(ref dFieldDictionary, nameof(AllocationDetailDTO.Query), ref iColumnCount);
            AddToFieldDictionary(ref dFieldDictionary, nameof(AllocationDetailDTO.Discount), ref iColumnCount);
            AddToFieldDictionary(ref dFieldDictionary, nameof(AllocationDetailDTO.DiscountDue), ref iColumnCount);
            AddToFieldDictionary(ref dFieldDictionary, nameof(AllocationDetailDTO.DueDate), ref iColumnCount);
            AddToFieldDictionary(ref dFieldDictionary, nameof(AllocationDetailDTO.Status), ref iColumnCount);
            AddToFieldDictionary(ref dFieldDictionary, nameof(AllocationDetailDTO.TransactionDate), ref iColumnCount);
            return SetDefaultFieldsToList(allFields, dFieldDictionary);
        }

        /// <summary>
        /// Only read by ShowTraderMissingMessage, to choose the wording of its message.
        /// </summary>
        private AllocationLedgerEnum _ledgerType;

        protected void ShowTraderMissingMessage()
        {
            // For example, AllocationLedgerEnum.PL gives "Supplier not found on the sheet". Every
            // other value gives the "Customer" wording.
            string msg = (_ledgerType ==AllocationLedgerEnum.PL ? "Supplier" : "Customer") + " not found on the sheet";

            EventPublisher.Publish(new BusinessErrorEvent(msg));
        }

        /// <summary>
        /// Loads the field list on a thread-pool task and relabels the URN field. First throws if
        /// the list has no URN entry.
        /// </summary>
        protected override Task<List<BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs)
        {
            return Task.Run(() =>
            {
                var dtos = InternalGetAvailableFieldsDTO<TDetail>();
                dtos.First(x => x.Name == nameof(AllocationDetailDTO.URN)).FriendlyName = "URN";
                return dtos;
            });
        }

        /// <summary>
        /// Calls allocDataFunc once and flattens its result into a single list, with all credit
        /// entries first and then all debit entries, each group in its original order.
        /// </summary>
        protected static List<object> GetOutstandingItems(
            Func<BrowseGetDataArgs, LedgerAllocationCreditDebitDTO> allocDataFunc,
            AccountItemsGetDataArgs dataArgs)
        {
            var resultSet = new List<object>();
            var debitAndCreditData = allocDataFunc(dataArgs);
            resultSet.AddRange(debitAndCreditData.CreditEntries.Select(x => x).ToList());
            resultSet.AddRange(debitAndCreditData.DebitEntries.Select(x => x).ToList());
            return resultSet;
        }

        /// <summary>
        /// The Reference of the row is the value used for the primary column.
        /// </summary>
        protected override string PrimaryColumnValue(object dto)
        {
            return ((AllocationDetailDTO)dto).Reference;
        }
    }

    /// <summary>
    /// Single-select browse over code/name pairs whose columns and captions come from the
    /// CodeAndNameBrowseDTO given at construction.
    /// </summary>
    public abstract class CodeAndNameItemsBrowse : UI.BrowseCore.SimpleBrowseBase<CodeAndNameDTO>
    {
        /// <summary>
        /// Set once the columns are added, so a later ConfigureBrowse call does not add the code
        /// and description columns a second time.
        /// </summary>
        private bool _isDone;

        public CodeAndNameBrowseDTO CodeAndNameBrowseDTO { get; private set; }

        public CodeAndNameItemsBrowse(
            CodeAndNameBrowseDTO codeAndNameBrowseDTO,
            Prilelia.Excelerator.Types.Browse.IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
            CodeAndNameBrowseDTO = codeAndNameBrowseDTO;
        }

        protected override void ConfigureBrowse()
        {
            // Runs before the guarded block because the column setup below dereferences
            // ItemSource.
            SetItemSource();

            if (!_isDone)
            {
                if (CodeAndNameBrowseDTO.ShowCode)
                    ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create(
                        CodeAndNameBrowseDTO.CodeCaption,  x => x.Code));
                if (CodeAndNameBrowseDTO.ShowDescription)
                    ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create(
                        CodeAndNameBrowseDTO.DescriptionCaption,  x => x.Name));
                // Single selection, because CopyResults writes one code into the row.
                IsMultiSelectionAllowed = false;
                ItemSource.Caption = CodeAndNameBrowseDTO.FormCaption;
                _isDone = true;
            }
        }
        protected override bool SupportsV2FilterAnticipation => true;

        protected override string PrimaryColumnValue(CodeAndNameDTO dto)
        {
            return dto.Code;
        }

        /// <summary>
        /// Writes only the code, into the column named by the property of the current range.
        /// </summary>
        protected override void CopyResults(int lineIndex, CodeAndNameDTO resultSet)
        {
            SpreadsheetIOAPI.PutValue(lineIndex, CurrentRange.PropertyName.FullName(), resultSet.Code);
        }

        /// <summary>
        /// Creates an item source only when none is set, so a source assigned earlier (for example
        /// by a subclass) is kept.
        /// </summary>
        protected virtual void SetItemSource()
        {
            if (ItemSource == null)
                ItemSource = new Prilelia.Excelerator.Types.Browse.ItemSource<CodeAndNameDTO>();
        }
    }

    /// <summary>
    /// Same browse as CodeAndNameItemsBrowse, but derived classes set visibility and captions by
    /// overriding properties instead of passing a DTO.
    /// </summary>
    public abstract class CodeAndNameItemsBrowseNew : UI.BrowseCore.SimpleBrowseBase<CodeAndNameDTO>
    {
        /// <summary>
        /// Protected, so derived classes can read it. Once set, later ConfigureBrowse calls skip
        /// the column setup.
        /// </summary>
        protected bool _isDone;

        protected virtual bool ShowCode => true;

        protected virtual string CodeCaption => "Code";

        protected virtual bool ShowDescription => true;

        protected virtual string DescriptionCaption => "Description";

        protected virtual string FormCaption { get; private set; }

        public CodeAndNameItemsBrowseNew(Prilelia.Excelerator.Types.Browse.IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
        }

        protected override void ConfigureBrowse()
        {
            SetItemSource();

            if (!_isDone)
            {
                if (ShowCode)
                    ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create(
                        CodeCaption,  x => x.Code));
                if (ShowDescription)
                    ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create(
                        DescriptionCaption,  x => x.Name));
                IsMultiSelectionAllowed = false;
                ItemSource.Caption = FormCaption;
                _isDone = true;
            }
        }
        protected override bool SupportsV2FilterAnticipation => true;

        /// <summary>
        /// When overridden to true, CopyResults writes the name instead of the code.
        /// </summary>
        protected virtual bool CopyNameToSheet => false;

        protected override string PrimaryColumnValue(CodeAndNameDTO dto)
        {
            return dto.Code;
        }

        /// <summary>
        /// Writes to the same column as the current range's property in both cases; only the value
        /// written changes with CopyNameToSheet.
        /// </summary>
        protected override void CopyResults(int lineIndex, CodeAndNameDTO resultSet)
        {
            if (CopyNameToSheet)
                SpreadsheetIOAPI.PutValue(lineIndex, CurrentRange.PropertyName.FullName(), resultSet.Name);
            else
                SpreadsheetIOAPI.PutValue(lineIndex, CurrentRange.PropertyName.FullName(), resultSet.Code);
        }

        protected virtual void SetItemSource()
        {
            if (ItemSource == null)
                ItemSource = new Prilelia.Excelerator.Types.Browse.ItemSource<CodeAndNameDTO>();
        }
    }

    /// <summary>
    /// Settings for CodeAndNameItemsBrowse: which of the two columns to show, their captions, and
    /// the caption of the form.
    /// </summary>
    public class CodeAndNameBrowseDTO
    {
        public bool ShowCode { get; set; }
        public string CodeCaption { get; set; }

        public bool ShowDescription { get; set; }
        public string DescriptionCaption { get; set; }

        public string FormCaption { get; set; }

        public CodeAndNameBrowseDTO(bool showCode, bool showDescription, 
            string codeCaption, string descriptionCaption, string formCaption)
        {
            ShowCode = showCode;
            ShowDescription = showDescription;
            CodeCaption = codeCaption;
            DescriptionCaption = descriptionCaption;
            FormCaption = formCaption;
        }

        /// <summary>
        /// Leaves both flags false and all captions null, so neither column is shown until the
        /// properties are set.
        /// </summary>
        public CodeAndNameBrowseDTO()
        {
        }
    }
}
