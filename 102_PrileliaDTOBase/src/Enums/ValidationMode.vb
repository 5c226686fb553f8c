Namespace Enums
    ''' <summary>
    ''' NotSet is 0, so an unassigned mode reads NotSet.
    ''' </summary>
    Public Enum ValidationMode
        NotSet = 0
        Validation = 1
        Save = 2
        Calculate = 3
    End Enum
End Namespace
