''' <summary>
''' Implementations return the finished query as one string from BuildQuery.
''' </summary>
Public Interface IQueryBuilder
    ''' <summary>
    ''' Configure and Performs Query Construction
    ''' </summary>
    ''' <returns>Constructed Query</returns>
    ''' <remarks></remarks>
    Function BuildQuery() As String
End Interface
