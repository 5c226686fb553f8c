Imports Prilelia.IxleVo.Finance.Types

''' <summary>
''' Defines functions which must be provided by the various forms 
''' of code structure objects, including business objects and search forms
''' </summary>
Public Interface ICodeStructureProvider
    ''' <summary>
    ''' The posting code comes back as the richer PostingCodeStructure, and the other four as
    ''' plain StructuredCode values.
    ''' </summary>
    Function GetPostingCode() As PostingCodeStructure
    Function GetCostCentre() As StructuredCode
    Function GetAccountCode() As StructuredCode
    Function GetPRExpenseCode() As StructuredCode
    Function GetPRRevenueCode() As StructuredCode
End Interface
