' Contract for a sourced business object that holds an expense/revenue code and its detail record.
Imports Prilelia.DTO.Base.Core

Namespace PR
    Public Interface IExpRevCode
        Inherits IBusinessObjectWithSource
        Property ExpRevCode As String
        Property PRExpRevDTO As PRExpRevDTO
    End Interface

End Namespace
