namespace Prilelia.Excelerator.Sage200.Services.NLJournals
{
    /// <summary>
    /// Browse range names, matched as exact strings; note the property Dates maps to "Date" and
    /// PostingTypes to "PostingOptions", so member and value differ.
    /// </summary>
    public static class BrowseRanges
    {
        /// <summary>
        /// Constant for REV to find the range for filtered dates
        /// </summary>
        public const string Dates = "Date";

        /// <summary>
        /// Constant for REV to find the values for the journal types
        /// </summary>
        public const string JournalTypes = "JournalTypes";


        /// <summary>
        /// Constant for REV to find the values for the posting types
        /// </summary>
        public const string PostingTypes = "PostingOptions";

        /// <summary>
        /// Constant for REV to find the values for the nominal accounts
        /// </summary>
        public const string NominalAccounts = "NominalAccounts";

        /// <summary>
        /// Constant for REV to find the values for the cost centres
        /// </summary>
        public const string CostCentres = "CostCentres";

        /// <summary>
        /// Constant for REV to find the values for the departments
        /// </summary>
        public const string Departments = "Departments";

        /// <summary>
        /// Constant for REV to find the values for the TransactionAnalysises
        /// </summary>
        public const string TransactionAnalysises = "TransactionAnalysises";

        /// <summary>
        /// Constant for REV to find the values for the TaxCodes
        /// </summary>
        public const string TaxCodes = "TaxCodes";

        /// <summary>
        /// Constant for REV to find the values for the TaxTypes
        /// </summary>
        public const string TaxTypes = "TaxTypes";
    }
    /// <summary>
    /// Workbook range names for journal entry cells; lower case with underscores, unlike the dotted
    /// DTO names used for cash book ranges.
    /// </summary>
    public static class RangeNames
    {
        /// <summary>
        /// Only this name carries the "s200_" prefix; lookups must use the full string.
        /// </summary>
        public const string JournalNumber = "s200_journal_number";
        public const string BatchTitle = "journal_title";
        public const string BatchDate = "journal_date";
        public const string AccountNumber = "account_number";
        public const string CostCentre = "cost_centre";
        public const string Department = "department";
        public const string Narrative = "narrative";
        /// <summary>
        /// Debit and credit have separate ranges, while Value is a third single-amount range.
        /// </summary>
        public const string Debit = "debit_amount";
        public const string Credit = "credit_amount";
        public const string Value = "value";
        public const string JobCode = "job_code";
        public const string JobCostCode = "job_cost_code";
        /// <summary>
        /// Member casing differs from the rest, but only the string value is matched.
        /// </summary>
        public const string Journalholdpost = "journal_hold_post";
        public const string Postingoptions = "posting_options";

        public const string AccountType = "account_type";
        public const string AccountName = "account_name";

        public const string TaxType = "tax_type";
        public const string TaxTypeDesc = "tax_type_desc";

        public const string TaxCode = "tax_code";
        public const string TaxCodeDesc = "tax_code_desc";


        public const string TransAnalysis = "trans_analysis";

        public const string ReversingDate = "reversing_date";
        public const string PostedDate = "posted_date";

        /// <summary>
        /// Recurrence count and dates pair up for recurring journals.
        /// </summary>
        public const string NumberOfRecurrences = "no_of_recurrences";
        public const string RecurrencesDate = "recurrences_dates";

        public const string CostCentreDescription = "cost_centre_description";
        public const string DepartmentDescription = "department_description";

    }
}
