Namespace Enums
    ''' <summary>
    ''' NotSet is 0, so an unassigned mode reads NotSet.
    ''' </summary>
    Public Enum ValidationMode
        NotSet = 0
        Validation = 1
        Save = 2
        Calculate = 3
        ' 001's full validation, its fail-fast save and its warnings-as-non-critical modes.
        Full = 4
        SaveOnCriticalFail = 5
        ReportWarningsNonCritical = 6
        ' 058's patch of existing order lines.
        Patch = 7
        ' 062's journal validation in which an entered journal number is applied.
        Transaction = 8
        ' 109's order payment validation: stop at the first failing item, or go through them all.
        FailFirst = SaveOnCriticalFail
        [Continue] = Full
    End Enum
End Namespace
