' Produces the next multi-company reference number, returned as a string.
Namespace Interfaces
Public Interface IMultiCompanyReferenceNextNumber
    Function GetNextNumber() As String
End Interface
End Namespace
