/*
 * Adds a third row type, T3, to the two-type browse, together with its column factory and its
 * CopyResult and FilterRecord overloads. Copying and the fast-entry check follow the same
 * per-source walk as the other levels. InternalCopyResultsByType first lets the T1/T2 level handle
 * an item, then tries T3.
 */
using System.Collections;
using System.Collections.Generic;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    public abstract class MultipleBrowseBase<T1, T2, T3> : MultipleBrowseBase<T1, T2>
   where T1 : class
   where T2 : class
   where T3 : class
    {
        private ColumnFactory<T3> _columnFactoryT3 = new ColumnFactory<T3>();


        public ColumnFactory<T3> ColumnFactoryT3
        {
            get => _columnFactoryT3;
        }

        /// <summary>
        /// Gives each selected item one index across the IsOk sources and raises AfterCopyResult
        /// after each item. An item matching none of the types still uses up an index.
        /// </summary>
        protected override void InternalCopyResults()
        {
            int useIndex = Index;

            foreach (IItemSource itemSource in Itemsources)
            {
                if (!itemSource.IsOk)
                    continue;

                foreach (object selectedData in itemSource.SelectedData)
                {
                    InternalCopyResultsByType(selectedData, useIndex);
                    RaiseAfterCopyResultSet(useIndex, selectedData);
                    ++useIndex;
                }
            }
        }

        /// <summary>
        /// Returns false after copying when a source has exactly one match, and true on a null
        /// result or several matches. A source with no match is remembered by its list type name
        /// and is not checked again.
        /// </summary>
        protected override bool InternalCheckCanBrowse()
        {
            List<string> typesDone = new List<string>();

            foreach (IItemSource itemSource in Itemsources)
            {
                if (!typesDone.Contains(itemSource.Items.GetType().ToString()))
                {
                    IList checkResults;
                    
                    // The first generic argument picks the overload. Anything that is not T1 or T2
                    // is cast to IList<T3>.
                    if (itemSource.Items.GetType().GetGenericArguments()[0] == typeof(T1))
                        checkResults = FilterRecord(EnteredValue, (IList<T1>)itemSource.Items);
                    else if (itemSource.Items.GetType().GetGenericArguments()[0] == typeof(T2))
                        checkResults = FilterRecord(EnteredValue, (IList<T2>)itemSource.Items);
                    else
                        checkResults = FilterRecord(EnteredValue, (IList<T3>)itemSource.Items);
                  
                    if (checkResults == null)
                        return true;

                    int resultCount = checkResults.Count;

                    // Boxed Visual Basic comparisons that here mean resultCount == 1 and
                    // resultCount > 1.
                    if ((bool)Microsoft.VisualBasic.CompilerServices.Operators.ConditionalCompareObjectEqual((object)resultCount, (object)1, false))
                    {
                        itemSource.IsOk = true;
                        itemSource.SelectedData.Add(checkResults[0]);
                        InternalCopyResults();
                        return false;
                    }
                    else if ((bool)Microsoft.VisualBasic.CompilerServices.Operators.ConditionalCompareObjectGreater((object)resultCount, (object)1, false))
                    {
                        return true;
                    }

                    typesDone.Add(itemSource.Items.GetType().ToString());
                }
            }

            return true;
        }

        /// <summary>
        /// Delegates to the T1/T2 level first, so the earlier type wins when an item could match
        /// more than one type.
        /// </summary>
        protected override bool InternalCopyResultsByType(object selectedItem, int offset)
        {
            if (base.InternalCopyResultsByType(selectedItem, offset))
                return true;

            if (selectedItem is T3 item3)
                this.CopyResult(offset, item3);
            else
                return false;

            return true;
        }

        public abstract void CopyResult(int useIndex, T3 resultSet);

        protected abstract IList FilterRecord(string value, IList<T3> checkValueInItems);
    }
}
