Namespace QueryBuilder.Enums

    ''' <summary>
    ''' Top Unit Enumerations
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum TopUnit
        ''' <summary>
        ''' Records is value 0, so an unset TopUnit field means Records.
        ''' </summary>
        Records
        Percent
    End Enum
End Namespace
