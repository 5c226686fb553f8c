Namespace QueryBuilder.Enums

    ''' <summary>
    ''' Sorting Enumerations
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum Sorting
        ''' <summary>
        ''' Ascending is value 0, the default when a Sorting field is unset.
        ''' </summary>
        Ascending
        Descending
    End Enum
End Namespace
