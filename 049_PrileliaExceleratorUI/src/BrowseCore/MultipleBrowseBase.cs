/*
 * Base for a browse that can show one or more item sources of T1 rows and pass the chosen rows to
 * CopyResult with consecutive indexes starting at Index. DisplayBrowse creates the form and fills
 * Itemsources through SetDataSources, from GetData or from the single ItemSource. In fast-entry
 * mode it first tries to resolve EnteredValue to one row with FilterRecord, without showing the
 * form. Chosen rows go to OnSelectedMethodToInvoke when set, or else one by one to CopyResult,
 * with AfterCopyResult raised after each. The two- to four-type subclasses extend this flow with
 * more row types.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Microsoft.VisualBasic.CompilerServices;
using Interfaces = Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    public abstract class MultipleBrowseBase<T1> : BrowseDataBase, IBrowseEvents
    {
        /// <summary>
        /// Receives the selected items and Index as the first target index. When this delegate is
        /// set, it replaces the per-row CopyResult loop.
        /// </summary>
        public delegate void OnSelectedMethodDelegate(List<T1> selectedItems, int startIndex);

        public event IBrowseEvents.DataSourceSetEventHandler DataSourceSet;
        public event IBrowseEvents.AfterCopyResultEventHandler AfterCopyResult;
        protected abstract List<IItemSource> GetData();

        public OnSelectedMethodDelegate OnSelectedMethodToInvoke { get; set; }

        protected bool IsMultiSelectionAllowed { get; set; }

        public ItemSource<T1> ItemSource { get; set; }

        public ColumnFactory<T1> ColumnFactoryT1 { get; private set; } = new ColumnFactory<T1>();


        /// <summary>
        /// Returns true when results were copied, or when fast entry skips the form. Returns false
        /// when there is no data or the user does not confirm.
        /// </summary>
        public override bool DisplayBrowse()
        {
            if (BrowseFormFactory == null)
                BrowseFormFactory = new BrowseFormFactory();

            // Each call starts with a new form and an emptied Itemsources list, so sources from an
            // earlier call are not shown again.
            this.BrowseForm = null;
            this.BrowseForm = BrowseFormFactory.CreateBrowseForm();
            this.Itemsources.Clear();

            ConfigureBrowse();

            SetDataSources();

            // In fast entry the form is dropped and true is returned when EnteredValue is blank,
            // or when InternalCheckCanBrowse already found and copied exactly one match.
            if (this.IsFastEntry)
                if (string.IsNullOrWhiteSpace(this.EnteredValue) || InternalCheckCanBrowse() == false)
                {
                    this.BrowseForm = null;
                    return true;
                }

            // An explicit title wins; otherwise the first source's caption is used.
            if (string.IsNullOrWhiteSpace(this.BrowseForm.Title) && this.Itemsources.Count > 0)
                this.BrowseForm.Title = this.Itemsources[0].Caption;

            BrowseForm.FilterTextSearch = EnteredValue;

            this.BrowseForm.SetDataSource(this.Itemsources);

            // The form is shown when at least one source has items. For example, sources with 0
            // and 3 items still display.
            bool haveData = false;

            foreach (IItemSource itemSource in this.Itemsources)
                if (itemSource.Items.Count > 0)
                    haveData = true;

            if (!haveData)
            {
                this.BrowseForm.DisplayNoData();
                return false;
            }

            // Multi-selection needs all three conditions: not fast entry, allowed by the subclass,
            // and requested through UseMultiSelection.
            BrowseForm.IsMultiSelectionAllowed = IsFastEntry == false && IsMultiSelectionAllowed && UseMultiSelection;

            BrowseForm.Display();

            if (!BrowseForm.IsOK)
                return false;

            InternalCopyResults();

            return true;
        }

        protected abstract IList FilterRecord(string value, IList<T1> checkValueInItems);

        /// <summary>
        /// Returns false only when a source yields exactly one match. In that case it marks the
        /// source OK, adds the match to its SelectedData and copies results at once. A null filter
        /// result, or more than one match, returns true so the form is shown. Zero matches moves on
        /// to the next source. Sources whose Items share a runtime type are checked only once,
        /// keyed by the type name.
        /// </summary>
        protected virtual bool InternalCheckCanBrowse()
        {
            List<string> typesDone = new List<string>();


            foreach (IItemSource itemSource in this.Itemsources)
                if (!typesDone.Contains(itemSource.Items.GetType().ToString()))
                {
                    // The cast assumes every source at this level holds an IList<T1>.
                    IList checkResults = this.FilterRecord(EnteredValue, (IList<T1>)itemSource.Items);

                    if (checkResults == null)
                        return true;

                    int resultCount = checkResults.Count;

                    if (resultCount == 1)
                    {
                        itemSource.IsOk = true;
                        itemSource.SelectedData.Add(checkResults[0]);
                        this.InternalCopyResults();
                        return false;
                    }
                    else
                    if (resultCount > 1)
                    {
                        return true;
                    }

                    typesDone.Add(itemSource.Items.GetType().ToString());
                }

            return true;
        }

        /// <summary>
        /// When GetData returns null, only ItemSource is used, and it must have been assigned
        /// beforehand. Otherwise every returned source is used. Each SelectedData is cleared so
        /// earlier selections are not copied again.
        /// </summary>
        protected override void SetDataSources()
        {
            var sources = this.GetData();
            if (sources == null)
            {
                if (this.ItemSource == null)
                    throw new Exception("Item source required.");

                this.ItemSource.SelectedData.Clear();
                this.Itemsources.Add(this.ItemSource);

                // DataSourceSet receives the single ItemSource in this branch and the whole source
                // list in the other.
                DataSourceSet?.Invoke(this.ItemSource);
            }
            else
            {
                this.DataSourceSet?.Invoke(sources);

                foreach (IItemSource itemSource in sources)
                {
                    itemSource.SelectedData.Clear();
                    this.Itemsources.Add(itemSource);
                }
            }
        }

        /// <summary>
        /// The delegate path passes only ItemSource's SelectedData, cast to List&lt;T1&gt;, without
        /// looking at the other sources or IsOk. The loop skips sources not marked IsOk and keeps
        /// counting across sources. For example, Index 5 with two rows chosen in one source and one
        /// in the next gives indexes 5, 6 and 7.
        /// </summary>
        protected virtual void InternalCopyResults()
        {
            if (this.OnSelectedMethodToInvoke != null)
            {
                this.OnSelectedMethodToInvoke.Invoke((List<T1>)ItemSource.SelectedData, this.Index);
                return;
            }

            int useIndex = this.Index;

            foreach (IItemSource itemSource in this.Itemsources)
            {
                if (!itemSource.IsOk)
                    continue;
                foreach (object selected in itemSource.SelectedData)
                {
                    // Converts the boxed selection to T1 through the Visual Basic runtime
                    // conversion helper.
                    this.CopyResult(useIndex, Conversions.ToGenericParameter<T1>(selected));
                    RaiseAfterCopyResultSet(useIndex, selected);
                    ++useIndex;
                }
            }
        }

        protected override void ConfigureBrowse()
        {
        }

        public abstract void CopyResult(int useIndex, T1 resultSet);

        protected void RaiseAfterCopyResultSet(int rowIndex, object item)
        {
            AfterCopyResult?.Invoke(rowIndex, item);
        }
    }
}
