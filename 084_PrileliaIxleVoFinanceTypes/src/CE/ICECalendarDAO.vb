' Data access for financial calendar entries, with most queries scoped by a calendar code string,
' fincal.
Namespace CE
Public Interface ICECalendarDAO

    Function ExistsAfterDate(fDate As Date, fincal As String) As Boolean

    Function FirstBeforeDate(fDate As Date, fincal As String) As CECalendarDTO

    Function FindPeriod(sPeriod As String, year As String, fincal As String) As CECalendarDTO

    ''' <summary>
    ''' Takes no calendar code, unlike the other three methods.
    ''' </summary>
    Function PeriodList() As List(Of String)

End Interface
End Namespace
