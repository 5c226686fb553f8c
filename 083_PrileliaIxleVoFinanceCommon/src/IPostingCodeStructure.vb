Imports Prilelia.IxleVo.Finance.Types

''' <summary>
''' This structure allows searching for details and non-detail
''' posting codes based on a standard 'composite' code string.
''' </summary>
Public Interface IPostingCodeStructure : Inherits IStructuredCode
    ''' <summary>
    ''' postingCode is ByRef, so the implementation may rewrite the caller's variable.
    ''' </summary>
    Function ValidateCode(ByRef postingCode As String) As String
    ReadOnly Property CostCentre As String
    ReadOnly Property AccountCode As String
End Interface
