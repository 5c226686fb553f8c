' Defines a business-object contract, with a source, that holds a nominal code, cost centre,
' account code, posting-code data and short-code data.
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Finance.Types.SL
Namespace GL
    Public Interface IGLCodeDetails
        Inherits IBusinessObjectWithSource
        Property NominalCode As String
        Property PostingCodeData As PostingCodeDTO
        Property ShortCodeData As NLShortCodeDTO
        Property CostCentre As String
        Property AccountCode As String
    End Interface
End Namespace
