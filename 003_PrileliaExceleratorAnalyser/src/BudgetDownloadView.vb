Imports Prilelia.IxleVo.Finance.Types.BudgetActuals

''' <summary>
''' What the download form chose: the twelve budget codes, the posting code, account and cost
''' centre ranges, the kind of posting codes, the period of the year to date and the options.
''' </summary>
Public Class BudgetDownloadView
    Public Property OKSelected As Boolean
    Public Property BudgetCode As New List(Of String)(New String(11) {})
    Public Property StartPostCode As String
    Public Property EndPostCode As String
    Public Property StartAccountCode As String
    Public Property EndAccountCode As String
    Public Property StartCostCentre As String
    Public Property EndCostCentre As String
    Public Property PostingCodeType As PostingCodeType
    Public Property YTDPeriod As String
    Public Property PostsWithoutBudgets As Boolean
    Public Property TurnOffCalc As Boolean
End Class
