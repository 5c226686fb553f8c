/*
 * Adds a fourth row type, T4, to the three-type browse, together with its column factory and its
 * CopyResult and FilterRecord overloads. Copying walks every confirmed source and lets
 * InternalCopyResultsByType try T1 to T3 through the base chain before trying T4. The fast-entry
 * check picks the FilterRecord overload for each source from the first generic argument of its
 * item list.
 */
using System.Collections;
using System.Collections.Generic;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    public abstract class MultipleBrowseBase<T1, T2, T3, T4> : MultipleBrowseBase<T1, T2, T3>
   where T1 : class
   where T2 : class
   where T3 : class
   where T4 : class
    {
        private ColumnFactory<T4> _columnFactoryT4 = new ColumnFactory<T4>();


        public ColumnFactory<T4> ColumnFactoryT4
        {
            get => _columnFactoryT4;
        }

        /// <summary>
        /// Gives each selected item one index across all IsOk sources, and raises AfterCopyResult
        /// after each item even when no type matched. OnSelectedMethodToInvoke is not consulted on
        /// this path.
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
        /// Returns true once some level of the chain has copied the item. False means the item is
        /// none of T1 to T4 and nothing was written.
        /// </summary>
        protected override bool InternalCopyResultsByType(object selectedItem, int offset)
        {
            if (base.InternalCopyResultsByType(selectedItem, offset))
                return true;

            if (selectedItem is T4 item4)
                this.CopyResult(offset, item4);
            else
                return false;

            return true;
        }

        protected override bool InternalCheckCanBrowse()
        {
            List<string> typesDone = new List<string>();

            foreach (IItemSource itemSource in Itemsources)
            {
                if (!typesDone.Contains(itemSource.Items.GetType().ToString()))
                {
                    IList checkResults;
                    
                    // The row type comes from the list's first generic argument, so Items must be
                    // a constructed generic type. Any type other than T1, T2 or T3 is cast to
                    // IList<T4>.
                    if (itemSource.Items.GetType().GetGenericArguments()[0] == typeof(T1))
                        checkResults = FilterRecord(EnteredValue, (IList<T1>)itemSource.Items);
                    else if (itemSource.Items.GetType().GetGenericArguments()[0] == typeof(T2))
                        checkResults = FilterRecord(EnteredValue, (IList<T2>)itemSource.Items);
                    else if (itemSource.Items.GetType().GetGenericArguments()[0] == typeof(T3))
                        checkResults = FilterRecord(EnteredValue, (IList<T3>)itemSource.Items);
                    else
                        checkResults = this.FilterRecord(EnteredValue, (IList<T4>)itemSource.Items);
                  
                    if (checkResults == null)
                        return true;

                    int resultCount = checkResults.Count;

                    // These Visual Basic runtime comparisons box the count and here act as
                    // resultCount == 1 and resultCount > 1.
                    if ((bool)Microsoft.VisualBasic.CompilerServices.Operators.ConditionalCompareObjectEqual((object)resultCount, (object)1, false))
                    {
                        // A single match is taken without showing the form. Returning false tells
                        // DisplayBrowse that results were already copied.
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

        public abstract void CopyResult(int useIndex, T4 resultSet);

        protected abstract IList FilterRecord(string value, IList<T4> checkValueInItems);
    }
}
