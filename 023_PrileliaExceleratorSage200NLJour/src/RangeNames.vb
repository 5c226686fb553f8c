' Holds lower-case range names that GetMetaData assigns as fields' PreviousVersionRangeName, so a
' journal field can also be matched under one of these names.
Namespace Prilelia.Excelerator.Sage200.NLJournals
Public Module RangeNames

   ''' <summary>
   ''' Linked to the header Reference field.
   ''' </summary>
   Public Const JournalNumber As String = "s200_journal_number"
   ''' <summary>
   ''' BatchTitle and BatchDate go to the header Narrative and JournalDate fields.
   ''' </summary>
   Public Const BatchTitle As String = "journal_title"
   Public Const BatchDate As String = "journal_date"
   Public Const AccountNumber As String = "account_number"
   Public Const CostCentre As String = "cost_centre"
   Public Const Department As String = "department"
   Public Const Narrative As String = "narrative"
   ''' <summary>
   ''' Debit and Credit name the two amount ranges that GetMetaData makes download-only.
   ''' </summary>
   Public Const Debit As String = "debit_amount"
   Public Const Credit As String = "credit_amount"
   Public Const Value As String = "value"
   Public Const JobCode As String = "job_code"
   Public Const JobCostCode As String = "job_cost_code"
   ''' <summary>
   ''' Linked to the JournalType field, while Postingoptions goes to PostingOptions.
   ''' </summary>
   Public Const Journalholdpost As String = "journal_hold_post"
   Public Const Postingoptions As String = "posting_options"
   Public Const AccountType As String = "account_type"
   Public Const AccountName As String = "account_name"
   Public Const TaxType As String = "tax_type"
   Public Const TaxTypeDesc As String = "tax_type_desc"
   Public Const TaxCode As String = "tax_code"
   Public Const TaxCodeDesc As String = "tax_code_desc"
   Public Const TransAnalysis As String = "trans_analysis"
   Public Const ReversingDate As String = "reversing_date"
   Public Const PostedDate As String = "posted_date"
   Public Const NumberOfRecurrences As String = "no_of_recurrences"
   Public Const RecurrencesDate As String = "recurrences_dates"
   Public Const CostCentreDescription As String = "cost_centre_description"
   Public Const DepartmentDescription As String = "department_description"
End Module
End Namespace
