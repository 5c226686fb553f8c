/*
 * Single-source browse for rows of type T. DisplayBrowse loads rows into ItemSource through
 * GetData and runs ConfigureBrowse once. It then tries to resolve EnteredValue to one row, using
 * the primary-column scan in GetLikelyFilterEffect when SupportsV2FilterAnticipation is true, or
 * FilterRecord otherwise. In fast entry a single match is copied without showing the form.
 * Otherwise the form is built with the filter text, any exactly matched row preselected and the
 * multi-selection rule, then shown. Confirmed rows go to OnSelectedMethodToInvoke, or row by row
 * from Index to CopyResults, which by default writes the primary column value into the current
 * range.
 */
using System.Collections;
using System.Collections.Generic;
using System.Windows;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    public abstract class SimpleBrowseBase<T> : BrowseDataBase, IBrowseEvents
    {
        public event IBrowseEvents.DataSourceSetEventHandler DataSourceSet;
        public event IBrowseEvents.AfterCopyResultEventHandler AfterCopyResult;

        public MultipleBrowseBase<T>.OnSelectedMethodDelegate OnSelectedMethodToInvoke { get; set; }


        public ColumnFactory<T> ColumnFactory { get; private set; } = new ColumnFactory<T>();

        protected virtual bool IsMultiSelectionAllowed { get; set; }

        /// <summary>
        /// Used to set the form's owner window. When it is null, no owner is set.
        /// </summary>
        protected readonly IProductState _productState;
        /// <summary>
        /// Makes ConfigureBrowse run only on the first DisplayBrowse of an instance.
        /// </summary>
        private bool _configurationDone;
        protected IBrowseForm _browseForm;

        /// <summary>
        /// The private setters keep these at 0 unless a subclass overrides them. CreateBrowseForm
        /// passes OverrideHeight to the form.
        /// </summary>
        protected virtual int OverrideWidth { get; private set; }
        /// <summary>
        /// Used for setting the nominated number of lines overriding the default calculation
        /// </summary>
        protected virtual int OverrideHeight { get; private set; }

        public ItemSource<T> ItemSource { get; set; }

        protected SimpleBrowseBase(IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams.SpreadsheetIOAPI, browseExceleratorBaseParams.RangeGroupStatusCache, browseExceleratorBaseParams.EventPublisher)
        {
            _productState = browseExceleratorBaseParams.ProductState;
        }

        /// <summary>
        /// Returns true when rows were copied, including the fast-entry shortcut. Returns false
        /// when there is no data or the dialog is not confirmed.
        /// </summary>
        public override bool DisplayBrowse()
        {
            _browseForm = null;

            // ItemSource is created on demand so SetDataSources can assign Items. An existing
            // instance is reused across calls.
            if (ItemSource == null)
                ItemSource = new ItemSource<T>();

            // Data is reloaded on every call, before the one-time ConfigureBrowse.
            SetDataSources();

            if (_configurationDone == false)
            {
                ConfigureBrowse();
                _configurationDone = true;
            }

            ItemSource.SelectedData.Clear();

            // checkValueInItem stays default unless one candidate row is found. rowFullyMatched
            // stays -1 unless a primary value equals the entered text.
            T checkValueInItem = default(T);
            int rowFullyMatched = -1;

            if (!string.IsNullOrWhiteSpace(EnteredValue))
            {
                if (this.SupportsV2FilterAnticipation)
                {
                    GetLikelyFilterEffect(EnteredValue, (IList<T>)ItemSource.Items, ref checkValueInItem, ref rowFullyMatched);
                }
                else
                {
                    IList checkResults = this.FilterRecord(EnteredValue, (IList<T>)ItemSource.Items);

                    if (checkResults != null)
                    {
                        // Only exactly one filtered row counts as a match, and this path never
                        // sets rowFullyMatched. The default FilterRecord returns null, so nothing
                        // matches unless a subclass overrides it.
                        if (checkResults.Count == 1)
                        {
                            checkValueInItem = Microsoft.VisualBasic.CompilerServices.Conversions.ToGenericParameter<T>(checkResults[0]);
                        }
                    }
                }
            }

            if (IsFastEntry && checkValueInItem != null)
            {
                InternalCopyResults(new List<T>() { checkValueInItem });
                return true;
            }

            // With an exact match and DontFilterIfOneFound set, the filter text is cleared before
            // CreateBrowseForm. The form then lists all rows, with the matched one preselected
            // further down.
            if (DontFilterIfOneFound && rowFullyMatched >= 0)
            {
                EnteredValue = "";
            }

            this.CreateBrowseForm();

            // The no-data test looks at SourceData and at SelectedData, which was cleared above.
            if (ItemSource.SourceData.Count == 0 && ItemSource.SelectedData?.Count == 0)
            {
                this.BrowseForm.DisplayNoData();
                return false;
            }

            if (rowFullyMatched >= 0)
                this.BrowseForm.SelectedIndex = rowFullyMatched;

            if (this._productState != null)
                ExceleratorUI.SetCurrentOwnerHwnd(this.BrowseForm as Window, this._productState);

            this.BrowseForm.Display();

            if (!this.BrowseForm.IsOK)
                return false;

            InternalCopyResults();

            return true;
        }

        protected virtual IList FilterRecord(string value, IList<T> checkValueInItems) => null;

        /// <summary>
        /// Scans rows in order, comparing PrimaryColumnValue with the trimmed text and ignoring
        /// case. A partial match counts and remembers the row; an exact match records its index,
        /// keeps that row and stops the scan. With values "AB", "ABC", "X": input "abc" skips "AB",
        /// then "ABC" matches exactly at index 1. Input "b" matches both "AB" and "ABC", has no
        /// exact match, and ends with matchedRow cleared and rowFullyMatched -1.
        /// </summary>
        protected virtual void GetLikelyFilterEffect(string value, IList<T> checkValueInItems, ref T matchedRow, ref int rowFullyMatched)
        {
            matchedRow = default(T);
            rowFullyMatched = -1;

            if (!SupportsV2FilterAnticipation)
                return;

            int numberMatched = 0;
            // DisplayBrowse calls this only with a non-blank value, so Trim is never given null
            // from there.
            string checkFor = value.Trim();
            int currentIndex = -1;

            foreach (T item in checkValueInItems)
            {
                ++currentIndex;

                // Rows with a null primary value are skipped. PrimaryColumnValue is evaluated up
                // to three times per row.
                if (PrimaryColumnValue(item) != null)
                {
                    if (PrimaryColumnValue(item).IndexOf(checkFor, System.StringComparison.OrdinalIgnoreCase) >= 0)
                    {
                        matchedRow = item;
                        ++numberMatched;
                    }

                    if (string.Equals(PrimaryColumnValue(item), checkFor, System.StringComparison.OrdinalIgnoreCase))
                    {
                        rowFullyMatched = currentIndex;
                        matchedRow = item;
                        break;
                    }
                }
            }

            if (numberMatched > 1 & rowFullyMatched <= 0)
                matchedRow = default(T);
        }

        protected virtual bool SupportsV2FilterAnticipation => false;

        protected virtual string PrimaryColumnValue(T dto) => null;

        /// <summary>
        /// Title falls back to an empty string when the caption is null. Multi-selection follows
        /// the same three-part rule as the multiple browse.
        /// </summary>
        protected virtual void CreateBrowseForm()
        {
            this.BrowseForm = GetBrowseForm();
            this.BrowseForm.FilterTextSearch = EnteredValue;
            this.BrowseForm.Title = ItemSource.Caption != null ? ItemSource.Caption : "";
            this.BrowseForm.SetDataSource(ItemSource);
            this.BrowseForm.IsMultiSelectionAllowed = (IsFastEntry == false && IsMultiSelectionAllowed && UseMultiSelection);
            this.BrowseForm.OverrideHeight = OverrideHeight;
        }

        /// <summary>
        /// Returns _browseForm when it has been set, otherwise a new form from BrowseFormFactory,
        /// creating a default factory first if none was assigned. The new form is not stored in
        /// _browseForm.
        /// </summary>
        protected virtual IBrowseForm GetBrowseForm()
        {
            if (this._browseForm == null)
            {
                if (this.BrowseFormFactory == null)
                    this.BrowseFormFactory = new BrowseFormFactory();

                return this.BrowseFormFactory.CreateBrowseForm();
            }

            return _browseForm;
        }

        protected virtual void InternalCopyResults()
        {
            InternalCopyResults((IList<T>)ItemSource.SelectedData);
        }
        /// <summary>
        /// The delegate path casts the selection to List&lt;T&gt;. Otherwise each row goes to Index
        /// plus its position, so Index 10 with three rows gives 10, 11 and 12.
        /// </summary>
        protected virtual void InternalCopyResults(IList<T> selectedData)
        {
            if (this.OnSelectedMethodToInvoke != null)
            {
                this.OnSelectedMethodToInvoke.Invoke((List<T>)selectedData, this.Index);
                return;
            }

            int offsetIndex = 0;

            foreach (T o in selectedData)
            {
                CopyResults(this.Index + offsetIndex, o);
                offsetIndex++;
            }
        }

        protected virtual void CopyResults(int lineIndex, T resultSet)
        {
            // Writes the row's primary value at lineIndex into the range named by
            // CurrentRange.RangeName.
            SpreadsheetIOAPI.PutValue(lineIndex, CurrentRange.RangeName, PrimaryColumnValue(resultSet));
        }

        /// <summary>
        /// The loading message is hidden in finally, so it goes away even if GetData throws.
        /// DataSourceSet is raised only after a successful load.
        /// </summary>
        protected override void SetDataSources()
        {
            PublishMessage("Loading data");
            try
            {
                ItemSource.Items = (IList)GetData();
            }
            finally
            {
                HidePublishMessage();
            }
            DataSourceSet?.Invoke(ItemSource);
        }

        protected override void ConfigureBrowse()
        {
        }

        protected abstract IList<T> GetData();

        protected void RaiseAfterCopyResultSet(int rowIndex, T item)
        {
            AfterCopyResult?.Invoke(rowIndex, item);
        }
    }
}
