/*
 * Adds a second row type, T2, to the single-type browse, with its own column factory and its
 * CopyResult and FilterRecord overloads. It introduces the virtual InternalCopyResultsByType,
 * which sends each selected object to the CopyResult overload for its runtime type. The three- and
 * four-type subclasses extend that chain.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Prilelia.Excelerator.Types.Interfaces;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    public abstract class MultipleBrowseBase<T1, T2> : MultipleBrowseBase<T1>
   where T1 : class
   where T2 : class
    {
        private ColumnFactory<T2> _columnFactoryT2 = new ColumnFactory<T2>();


        public ColumnFactory<T2> ColumnFactoryT2
        {
            get => _columnFactoryT2;
        }

        /// <summary>
        /// Same rule as the single-type version, except the filter overload is chosen by the list's
        /// first generic argument: T1 when it matches, T2 otherwise.
        /// </summary>
        protected override bool InternalCheckCanBrowse()
        {
            List<string> typesDone = new List<string>();

            foreach (IItemSource itemSource in Itemsources)
            {
                if (!typesDone.Contains(itemSource.Items.GetType().ToString()))
                {
                    IList checkResults;

                    if (itemSource.Items.GetType().GetGenericArguments()[0] == typeof(T1))
                        checkResults = FilterRecord(EnteredValue, (IList<T1>)itemSource.Items);
                    else
                        checkResults = FilterRecord(EnteredValue, (IList<T2>)itemSource.Items);

                    if (checkResults == null)
                        return true;

                    int resultCount = checkResults.Count;

                    // The Visual Basic runtime comparisons box the count and behave like
                    // resultCount == 1 and resultCount > 1.
                    if ((bool)Operators.ConditionalCompareObjectEqual(resultCount, 1, false))
                    {
                        itemSource.IsOk = true;
                        itemSource.SelectedData.Add(checkResults[0]);
                        InternalCopyResults();
                        return false;
                    }
                    else if ((bool)Operators.ConditionalCompareObjectGreater(resultCount, 1, false))
                    {
                        return true;
                    }

                    typesDone.Add(itemSource.Items.GetType().ToString());
                }
            }

            return true;
        }

        /// <summary>
        /// Walks the IsOk sources and gives each selected item the next index from Index onward.
        /// This level raises no AfterCopyResult and does not consult OnSelectedMethodToInvoke.
        /// </summary>
        protected override void InternalCopyResults()
        {
            int useIndex = Index;

            foreach (IItemSource itemSource in Itemsources)
            {
                if (!itemSource.IsOk)
                    continue;

                foreach (object selected in itemSource.SelectedData)
                {
                    InternalCopyResultsByType(selected, useIndex);
                    ++useIndex;
                }
            }
        }

        /// <summary>
        /// Tries T1 before T2. Returns false without writing when the item is neither, so a derived
        /// level can try its own type.
        /// </summary>
        protected virtual bool InternalCopyResultsByType(object selectedItem, int offset)
        {
            if (selectedItem is T1 item1)
                CopyResult(offset, item1);
            else if (selectedItem is T2 item2)
                this.CopyResult(offset, item2);
            else
                return false;

            return true;
        }

        public abstract void CopyResult(int useIndex, T2 resultSet);

        protected abstract IList FilterRecord(string value, IList<T2> checkValueInItems);
    }
}
