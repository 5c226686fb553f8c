' Plain value holders: a nominal split of a value by expense, project and nominal code, and a
' dated price line with current and new prices.
Namespace PurchaseOrders

Public Class NLDistributionDTO

    ''' <summary>
    ''' The three codes start as empty strings rather than Nothing.
    ''' </summary>
    Public Property ExpenseCode As String = ""

    Public Property ProjectCode As String = ""

    Public Property NominalCode As String = ""

    Public Property Value As Double


End Class

Public Class POPriceDetailDTO
    Public Property SequenceNumber As Integer

    Public Property StartDate As DateTime

    Public Property EndDate As DateTime

    Public Property Price As Double

    Public Property NewPrice As Double

End Class


End Namespace
