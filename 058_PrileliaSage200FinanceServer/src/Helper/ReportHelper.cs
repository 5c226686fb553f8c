/*
 * Prints a list of items to the printer through a Sage report. PrintItems checks the inputs, lets
 * the caller fill the report criteria through a callback, and then runs the report.
 * AddBlankCriterion is a helper that such a callback can use to add criteria that carry a name
 * only.
 */
using System;
using System.Collections.Generic;

namespace Prilelia.Sage200.Finance.Server.Helper
{
    public class ReportHelper
    {
        public bool PrintItems(List<object> items,
            string useLayout,
            Action<Sage.Accounting.Reporting.Criteria,List<object>> prepareCriteria)
        {
            // An empty or null list counts as success, and the layout is not checked in that case.
            if (items == null || items.Count == 0)
                return true;
            if (string.IsNullOrWhiteSpace(useLayout))
                throw new ArgumentNullException(nameof(useLayout));
            // Every "#" is removed, not only the first one, so "#Layout#1" becomes "Layout1".
            if (useLayout.StartsWith("#"))
                useLayout = useLayout.Replace("#", string.Empty);

            try
            {
                Sage.Accounting.Reporting.Report report = Sage.Accounting.Application.ReportingService.CreateReport();
                Sage.Accounting.Reporting.Criteria criteria = new Sage.Accounting.Reporting.Criteria();
                // The callback receives the same list that is disposed in the finally block, so it
                // must finish using the items before it returns.
                prepareCriteria(criteria,items);

                report.FileName = useLayout;
                report.OutputMode = Sage.Accounting.Reporting.OutputModeEnum.Printer;
                report.Criteria = criteria;
                report.Run();
                return true;
            }
            finally
            {
                // This runs even when report creation or Run throws. Each IDisposable item is
                // disposed, and every slot is set to null, so the caller's list keeps its count
                // but holds only nulls.
                if (items != null)
                {
                    for (int index = 0, loopTo = items.Count - 1; index <= loopTo; index++)
                    {
                        if (items[index] is IDisposable)
                            ((IDisposable)items[index]).Dispose();
                        items[index] = null;
                    }
                }
            }
        }

        public void AddBlankCriterion(Sage.Accounting.Reporting.Criteria criteria, List<string> criteriaNames)
        {
            
            // Each name becomes one criterion with no values. A null list throws before anything
            // is added.
            criteriaNames.ForEach(x => criteria.Add(new Sage.Accounting.Reporting.Criterion(){ Name = x }));
        }
    }
}
