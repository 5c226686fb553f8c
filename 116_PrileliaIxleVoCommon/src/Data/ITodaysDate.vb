Namespace Data
    Public Interface ITodaysDate
        ''' <summary>
        ''' Could call it TodaysDate, but then, the date "today" must be calculated
        ''' every time the procedure is run.  By requiring a call (without the 
        ''' parenthesys, you know for sure it hitting the database...
        ''' </summary>
        Function FullDate() As Date
        ''' <summary>
        ''' The forceLoad overloads let a caller ask for the value to be loaded again.
        ''' </summary>
        Function FullDate(ByVal forceLoad As Boolean) As Date

        ''' <summary>
        ''' Date-time counterpart of FullDate, with the same forceLoad overload.
        ''' </summary>
        Function FullDateTime() As Date
        Function FullDateTime(ByVal forceLoad As Boolean) As Date
    End Interface
End Namespace
