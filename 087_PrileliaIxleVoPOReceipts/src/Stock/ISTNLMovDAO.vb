Namespace Stock
    ''' <summary>
    ''' Save takes its DTO ByRef, so an implementation may replace the caller's variable, not just
    ''' its fields.
    ''' </summary>
    Public Interface ISTNLMovDAO
        Property UseNewMovements() As Boolean

        ''' <summary>
        ''' The minimum set of fields that you must pass in are:
        ''' ndxNLMov
        '''- ddtTran
        '''- dblValue 
        ''' </summary>
        ''' <param name="oSTNLMovDTO">Passed as reference becuase of the ndxNLMov being returned back</param>
        Sub Save(ByRef oSTNLMovDTO As STNLMovDTO)
    End Interface
End Namespace
