/*
 * Fixes the base class's operations to one workbook and worksheet passed at construction, so they
 * keep working on that sheet whatever the user activates; a null argument throws
 * ArgumentNullException.
 */
using System;

namespace Prilelia.Excelerator.Excel
{
    public class ExcelSpreadsheetIO : ExcelSpreadsheetIOBase
    {
        public ExcelSpreadsheetIO(Microsoft.Office.Interop.Excel.Application application, Microsoft.Office.Interop.Excel.Workbook processWorkbook,
            Microsoft.Office.Interop.Excel.Worksheet processWorksheet) : base(application)
        {
            Workbook = processWorkbook ?? throw new ArgumentNullException(nameof(processWorkbook));
            Worksheet = processWorksheet ?? throw new ArgumentNullException(nameof(processWorksheet));
        }

        protected override Microsoft.Office.Interop.Excel.Worksheet Worksheet { get; }
        protected override Microsoft.Office.Interop.Excel.Workbook Workbook { get; }
    }
}
