Namespace QueryBuilder.Enums

    ''' <summary>
    ''' Logic Operator Enumerations
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum LogicOperator
        ''' <summary>
        ''' And and Or are Visual Basic keywords, which is why they are bracketed.
        ''' </summary>
        [And]
        [Or]
    End Enum
End Namespace
