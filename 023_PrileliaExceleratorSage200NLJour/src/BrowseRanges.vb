' Holds fixed string names for the browse lists: dates, journal and posting types, nominal
' accounts, cost centres, departments, analysis codes, tax codes and tax types.
Namespace Prilelia.Excelerator.Sage200.NLJournals
Public Module BrowseRanges

   Public Const Dates As String = "Date"

   Public Const JournalTypes As String = "JournalTypes"
   ''' <summary>
   ''' The text here is PostingOptions, not the constant's own name.
   ''' </summary>
   Public Const PostingTypes As String = "PostingOptions"
   Public Const NominalAccounts As String = "NominalAccounts"
   Public Const CostCentres As String = "CostCentres"
   Public Const Departments As String = "Departments"
   Public Const TransactionAnalysises As String = "TransactionAnalysises"
   Public Const TaxCodes As String = "TaxCodes"
   Public Const TaxTypes As String = "TaxTypes"

End Module
End Namespace
