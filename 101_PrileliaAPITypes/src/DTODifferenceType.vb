''' <summary>
''' Kinds of difference reported when DTOs are compared.
''' </summary>
Public Enum DTODifferenceType
    Different
    ActualMissing
    ExpectedMissing
    Count
    MissingElement
    ' The names the comparers of 001 (C#) and 097 (VB) use for the same kinds.
    NewValueNotEqualExistingValue = Different
    MissingNewValue = ActualMissing
    Missing = ActualMissing
    CountMismatch = Count
    DifferentCount = Count
    ExtraNewArrayElement = MissingElement
    ArrayElement = MissingElement
End Enum
