/*
 * Supplies the base class's workbook and worksheet by asking Excel for the active ones on each
 * access, so every operation follows whatever the user currently has active. The static helpers
 * can also be called on their own without an instance. When the application reports no active
 * workbook they throw ExceleratorException instead of returning null.
 */
using System;
using Microsoft.Office.Interop.Excel;
using Prilelia.Excelerator.Types.Exceptions;

namespace Prilelia.Excelerator.Excel
{
    public class CurrentExcelSpreadsheetIO : ExcelSpreadsheetIOBase
    {
        public CurrentExcelSpreadsheetIO(Microsoft.Office.Interop.Excel.Application application) : base(application)
        {
        }

        public static Workbook GetActiveWorkbook(Microsoft.Office.Interop.Excel.Application application)
        {
            if (application.ActiveWorkbook == null)
            {
                throw new ExceleratorException("Worksheet object error when checking if ranges exists on sheet.  No active worksheet.  "
                    + Environment.NewLine + " Is the workbook in Protected View or perhaps are you editing a cell of data?");
            }
            return application.ActiveWorkbook;
        }

        public static Worksheet GetActiveWorksheet(Microsoft.Office.Interop.Excel.Application application)
        {
            return (Worksheet)GetActiveWorkbook(application).ActiveSheet;
        }

        /// <summary>
        /// Nothing is cached here, so two reads in one operation can see different sheets if the
        /// user switches sheets between them.
        /// </summary>
        protected override Worksheet Worksheet
        {
            get
            {
                return GetActiveWorksheet(CurrentApplication);
            }
        }

        protected override Workbook Workbook
        {
            get
            {
                return GetActiveWorkbook(CurrentApplication);
            }
        }
    }
}
