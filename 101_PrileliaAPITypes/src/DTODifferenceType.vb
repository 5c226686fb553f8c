''' <summary>
''' Kinds of difference reported when DTOs are compared.
''' </summary>
Public Enum DTODifferenceType
    Different
    ActualMissing
    ExpectedMissing
    Count
    MissingElement
End Enum
