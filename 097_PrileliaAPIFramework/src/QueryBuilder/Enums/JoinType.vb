Namespace QueryBuilder.Enums

    ''' <summary>
    ''' Should be kept in sync with the enum
    ''' in <see cref="Framework.QueryBuilder.SelectQuery">
    ''' SelectQuery Class</see>
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum JoinType
        ''' <summary>
        ''' Member order gives the values 0 to 3; InnerJoin is the default.
        ''' </summary>
        InnerJoin
        OuterJoin
        LeftJoin
        RightJoin
    End Enum
End Namespace
