Namespace QueryBuilder.Enums

    ''' <summary>
    ''' Comparison Enumerations
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum Comparison
        ''' <summary>
        ''' Brackets escape names that clash with Visual Basic keywords, such as Like and In.
        ''' </summary>
        [Equals]
        NotEquals
        [Like]
        NotLike
        GreaterThan
        GreaterOrEquals
        LessThan
        LessOrEquals
        [In]
        EqualTo = [Equals]
        GreaterThanEqualTo = GreaterOrEquals
        LessThanEqualTo = LessOrEquals
        ContainedInList = [In]
        ' Compared with no value, NotEquals is written IS NOT NULL.
        IsNotNull = NotEquals
    End Enum
End Namespace
