' Period lookup failures. The missing-period case formats period, year and calendar into its
' message, for example "Period 3 for year 2 not found on calendar X", and stores each value in
' Exception.Data.
Imports Prilelia.API.Framework.Exceptions

Namespace Exceptions
    Public Class ValidPeriodMissingException
        Inherits ValidPeriodException

        Public Sub New(ByVal period As String, ByVal year As String, ByVal finpercal As String)
            MyBase.New(String.Format("Period {0} for year {1} not found on calendar {2}", period, year, finpercal))
            MyBase.Data.Add("Period", period)
            MyBase.Data.Add("Year", year)
            MyBase.Data.Add("Finpercal", finpercal)
        End Sub
    End Class

    Public Class ValidPeriodException
        Inherits ServiceException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace
