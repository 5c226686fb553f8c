' Adds project, period, year and expense type, the project record and a generated GL code to the
' expense/revenue code contract.
Imports Prilelia.DTO.Base.Core

Namespace PR
    Public Interface IPRCodeDetails
        Inherits IBusinessObjectWithSource, IExpRevCode
        Property ProjectCode As String
        Property TransPeriod As String
        Property TransYear As String
        Property ExpenseType As String
        Property PrProjectDTO As PRProjectDTO
        Property GeneratedGLCode As String
    End Interface
End Namespace
